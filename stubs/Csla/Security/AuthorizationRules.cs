// Stand-in for CSLA .NET's Csla.Security.AuthorizationRules: which roles may read or write each
// property, checked against ApplicationContext.User. A property with no roles listed is open to
// everyone. Written for this program from its callers.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Csla.Security
{
    [Serializable]
    public class AuthorizationRules
    {
        private readonly Dictionary<string, string[]> _readRoles = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string[]> _writeRoles = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);

        internal AuthorizationRules() { }

        public void AllowRead(string propertyName, params string[] roles)
        {
            Allow(_readRoles, propertyName, roles);
        }

        public void AllowWrite(string propertyName, params string[] roles)
        {
            Allow(_writeRoles, propertyName, roles);
        }

        internal bool CanRead(string propertyName)
        {
            return IsAllowed(_readRoles, propertyName);
        }

        internal bool CanWrite(string propertyName)
        {
            return IsAllowed(_writeRoles, propertyName);
        }

        private static void Allow(Dictionary<string, string[]> rules, string propertyName, string[] roles)
        {
            string[] earlier;
            rules[propertyName] = rules.TryGetValue(propertyName, out earlier) ? earlier.Concat(roles).ToArray() : roles.ToArray();
        }

        private static bool IsAllowed(Dictionary<string, string[]> rules, string propertyName)
        {
            string[] roles;
            return !rules.TryGetValue(propertyName, out roles) || roles.Any(ApplicationContext.User.IsInRole);
        }
    }
}
