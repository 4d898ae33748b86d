/*
 * Reads one value from a current-user registry subkey as T, opened read-only, returning default(T)
 * when the subkey or value is absent and wrapping any exception in BelriBexError.
 */
using System;
using Microsoft.Win32;

namespace BelriBex.Common.Utilities
{
    public class Registry<T>
    {
        public T GetKeyFromCurrentUser(string subKey, string keyValue)
        {
            try
            {
                var keyToLook = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subKey, false);
                if (keyToLook != null)
                {
                    if (keyToLook.GetValue(keyValue) != null)
                    {
                        // This is an unboxing cast, so T must match the stored type exactly: a
                        // DWORD value comes back as int, so asking for long throws and is rethrown
                        // as BelriBexError.
                        return (T)keyToLook.GetValue(keyValue);
                    }
                    keyToLook.Close();
                }

                return default(T);
            }
            catch (Exception ex)
            {
                throw new BelriBexError("Error getting key from registry", ex);
            }
        }

    }
}
