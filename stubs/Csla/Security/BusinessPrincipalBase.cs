// Stand-in for CSLA .NET's Csla.Security.BusinessPrincipalBase: the base of the program's own
// principal. It wraps an identity; a role is held when the identity carries it as a role claim
// (a ClaimsIdentity or GenericIdentity with role claims added). Written for this program from its callers.
using System;
using System.Security.Claims;
using System.Security.Principal;

namespace Csla.Security
{
    [Serializable]
    public class BusinessPrincipalBase : IPrincipal
    {
        private readonly IIdentity _identity;

        protected BusinessPrincipalBase(IIdentity identity)
        {
            _identity = identity;
        }

        public virtual IIdentity Identity { get { return _identity; } }

        public virtual bool IsInRole(string role)
        {
            ClaimsIdentity claims = _identity as ClaimsIdentity;
            return claims != null && claims.HasClaim(claims.RoleClaimType, role);
        }
    }
}
