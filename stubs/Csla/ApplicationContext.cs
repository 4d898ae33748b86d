// Stand-in for CSLA .NET's Csla.ApplicationContext: the principal of the current user, kept on the
// thread as .NET does. Written for this program from its callers.
using System.Security.Principal;
using System.Threading;

namespace Csla
{
    public static class ApplicationContext
    {
        public static IPrincipal User
        {
            get { return Thread.CurrentPrincipal; }
            set { Thread.CurrentPrincipal = value; }
        }
    }
}
