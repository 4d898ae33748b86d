/*
 * Holds a configuration collection of ProductElement entries keyed by Name, which can be looked up
 * by index or by name. GetProductElementByName scans the entries in order with a case-sensitive
 * comparison and returns the first match, or null if none matches. Any exception it hits is logged
 * with its stack trace and rethrown.
 */
using System;
using System.Configuration;
using BelriBex.Common.Logging;

namespace BelriBex.Common.Utilities
{
    [ConfigurationCollection(typeof(ProductElement))]
    public class ProductCollection : ConfigurationElementCollection
    {
        public ProductElement this[int index]
        {
            get { return (ProductElement)BaseGet(index); }
        }
 
        protected override ConfigurationElement CreateNewElement()
        {
            return new ProductElement();
        }
 
        /// <summary>
        /// The configuration system uses Name as each element's key.
        /// </summary>
        protected override Object GetElementKey(ConfigurationElement element)
        {
            //return a unique key for the element
            return ((ProductElement)element).Name;
        }
 
        public ProductElement GetProductElementByName(string productName)
        {
            try
            {
                for (int i = 0; i < Count; i++)
                {
                    ProductElement iElement = this[i];
                    if (iElement.Name == productName)
                        return iElement;

                }
                return null;
            }
            catch (Exception e)
            {
                BelriBexLogging.WriteErrorLogFile(e.Message + e.StackTrace);
                // Rethrows after logging, so callers still see the failure.
                throw e;
            }
        }
    }
}
