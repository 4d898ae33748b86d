using System;
using Microsoft.Practices.EnterpriseLibrary.Caching;
using Microsoft.Practices.EnterpriseLibrary.Caching.Expirations;
using System.Runtime.InteropServices;
using BelriBex.Common.Logging;


namespace BelriBex.Common.Utilities
{
    [ComVisible(false)]
    /// <summary>
    /// Handles caching of objects.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class Caching<T>
    {
        // Cache manager.
        private ICacheManager mgr = null;

        // Enum holding values for multiple expiration periods.
        private enum Expire
        {
            DAYS,
            HOURS,
            MINUTES
        }

        /// <summary>
        /// Constructor. Gets cache manager from config file.
        /// </summary>
        public Caching()
        {
            try
            {
                mgr = CacheFactory.GetCacheManager();
            }
            catch (Exception)
            {
                BelriBexLogging.WriteErrorLogFile("Error loading cache manager. Probably cant read from config file.");
            }
        }


        #region AddToCache

        /// <summary>
        /// Add an object to the cache.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public void AddToCache(int key, T value)
        {
            AddToCache(key.ToString(), value);
        }

        /// <summary>
        /// Add an object to the cache.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public void AddToCache(string key, T value)
        {
            Add(key, value);
        }

        /// <summary>
        /// Add an object to the cache with an expiration date of x number of days
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        /// <param name="daysToExpire"></param>
        public void AddToCacheExpireInDays(string key, T value, int daysToExpire)
        {
            try
            {
                if (mgr.Contains(key))
                {
                    mgr.Remove(key);
                }

                Add(key, value, Expire.DAYS, daysToExpire);
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error adding: " + key + " to cache.", exc);
            }
        }

        /// <summary>
        /// Add an object to the cache with an expiration date of x number of hours.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        /// <param name="hoursToExpire"></param>
        public void AddToCacheExpireInHours(string key, T value, int hoursToExpire)
        {
            try
            {
                if (mgr.Contains(key))
                {
                    mgr.Remove(key);
                }

                Add(key, value, Expire.HOURS, hoursToExpire);
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error adding: " + key + " to cache.", exc);
            }
        }

        /// <summary>
        /// Add an object to the cache with an expiration date of x number of minutes.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        /// <param name="minutesToExpire"></param>
        public void AddToCacheExpireInMinutes(string key, T value, int minutesToExpire)
        {
            try
            {
                if (mgr.Contains(key))
                {
                    mgr.Remove(key);
                }

                Add(key, value, Expire.MINUTES, minutesToExpire);
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error adding: " + key + " to cache.", exc);
            }
        }

        /// <summary>
        /// Puts generic objects to cache. Is private thus the public methods have to wrap thier implementation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        private void Add(string key, T value)
        {
            try
            {
                if (mgr.Contains(key))
                {
                    mgr.Remove(key);
                }

                mgr.Add(key, value);
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error adding: " + key + " to cache.", exc);
            }
        }

        /// <summary>
        /// Puts generic objects to cache with an expiration date. Is private thus the public methods have to wrap thier implementation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        private void Add(string key, T value, Expire expiration, int expireValue)
        {
            try
            {
                if (mgr.Contains(key))
                {
                    mgr.Remove(key);
                }

                switch (expiration)
                {
                    case Expire.DAYS: mgr.Add(key, value, CacheItemPriority.High, null,
                                             new AbsoluteTime(new TimeSpan(expireValue, 0, 0, 0, 0)));
                                        break;

                    case Expire.HOURS: mgr.Add(key, value, CacheItemPriority.High, null,
                                             new AbsoluteTime(new TimeSpan(0, expireValue, 0, 0, 0)));
                                       break;

                    case Expire.MINUTES: mgr.Add(key, value, CacheItemPriority.High, null,
                                             new AbsoluteTime(new TimeSpan(0, 0, expireValue, 0, 0)));
                                         break;

                    default: mgr.Add(key, value, CacheItemPriority.High, null,
                                             new AbsoluteTime(new TimeSpan(expireValue, 0, 0, 0, 0)));
                                        break;
                }                
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error adding: " + key + " to cache.", exc);
            }
        }
        #endregion

        #region GetFromCache
        /// <summary>
        /// Get objects from cache.
        /// </summary>
        /// <param name="key"></param>
        public T GetFromCache(int key)
        {
            return GetFromCache(key.ToString());
        }

        /// <summary>
        /// Get objects from cache. The object to retrieve is denoted by the string 'key'.
        /// </summary>
        /// <param name="key"></param>
        public T GetFromCache(string key)
        {
            return GetData(key);
        }

        /// <summary>
        /// Gets generic objects from cache. Is private thus the public methods have to wrap thier implementation.
        /// </summary>
        /// <param name="key"></param>
        private T GetData(string key)
        {
            try
            {
                return (T)mgr.GetData(key);
            }
            catch (NullReferenceException)
            {   
                return default(T);
            }
            catch (Exception exc)
            {
                throw new BelriBexError("Error retrieving " + key + " from cache.", exc);
            }
        }

        /// <summary>
        /// Returns true if the cache contains an object for the specified key.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool Contains(int key)
        {
            return Contains(key.ToString());
        }

        /// <summary>
        /// Returns true if the cache contains an object for the specified key.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool Contains(string key)
        {
            try
            {
                return mgr.Contains(key);
            }
            catch (NullReferenceException)
            {
                return false;
            }
        }
        #endregion

        #region RemoveFromCache
        /// <summary>
        /// Removes an entry from the cache using the string as specified.
        /// </summary>
        /// <param name="key"></param>
        public void RemoveFromCache(int key)
        {
            RemoveFromCache(key.ToString());
        }

        /// <summary>
        /// Removes an entry from the cache using the string as specified.
        /// </summary>
        /// <param name="key"></param>
        public void RemoveFromCache(string key)
        {
            try
            {
                mgr.Remove(key);
            }
            catch (NullReferenceException)
            {
            }
        }
        #endregion

        #region ClearCache
        /// <summary>
        /// Clears cache
        /// </summary>
        public void ClearCache()
        {
            try
            {
                mgr.Flush();
            }
            catch (NullReferenceException)
            {
            }
        }
        #endregion
    }
}
