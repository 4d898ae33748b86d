// Stand-in for CSLA .NET's Csla.Validation.RuleArgs and RuleHandler: a validation rule is a method
// that checks one property of its target and, when the rule is broken, says why in Description.
// Written for this program from its callers.
using System;

namespace Csla.Validation
{
    public delegate bool RuleHandler(object target, RuleArgs e);

    [Serializable]
    public class RuleArgs
    {
        private readonly string _propertyName;

        public RuleArgs(string propertyName)
        {
            _propertyName = propertyName;
        }

        public string PropertyName { get { return _propertyName; } }

        public string Description { get; set; }
    }
}
