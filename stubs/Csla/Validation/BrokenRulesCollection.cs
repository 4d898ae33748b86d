// Stand-in for CSLA .NET's Csla.Validation.BrokenRulesCollection and BrokenRule: the read-only list
// of an object's rules that are broken now. Written for this program from its callers.
using System;
using System.Linq;

namespace Csla.Validation
{
    [Serializable]
    public class BrokenRule
    {
        private readonly string _ruleName;
        private readonly string _property;
        private readonly string _description;

        internal BrokenRule(string ruleName, string property, string description)
        {
            _ruleName = ruleName;
            _property = property;
            _description = description;
        }

        public string RuleName { get { return _ruleName; } }
        public string Property { get { return _property; } }
        public string Description { get { return _description; } }
    }

    [Serializable]
    public class BrokenRulesCollection : Core.ReadOnlyBindingList<BrokenRule>
    {
        internal BrokenRulesCollection() { }

        internal void SetBroken(BrokenRule rule)
        {
            SetMended(rule.RuleName);
            IsReadOnly = false;
            base.Add(rule);
            IsReadOnly = true;
        }

        internal void SetMended(string ruleName)
        {
            BrokenRule rule = this.FirstOrDefault(item => item.RuleName == ruleName);
            if (rule == null)
                return;
            IsReadOnly = false;
            base.Remove(rule);
            IsReadOnly = true;
        }

        /// <summary>The descriptions of the broken rules, one a line.</summary>
        public override string ToString()
        {
            return string.Join(Environment.NewLine, this.Select(rule => rule.Description));
        }
    }
}
