// Stand-in for CSLA .NET's Csla.CommandBase: a command object whose DataPortal_Execute the data
// portal runs. Written for this program from its callers.
using System;

namespace Csla
{
    [Serializable]
    public abstract class CommandBase
    {
        protected virtual void DataPortal_Execute()
        {
            throw new NotSupportedException(GetType().Name + " does not implement DataPortal_Execute.");
        }
    }
}
