// Stand-in for CSLA .NET's Csla.Validation.ValidationRules: the rules an object adds in
// AddBusinessRules, run when a property changes, with the broken ones kept in BrokenRulesCollection.
// Written for this program from its callers.
using System;
using System.Collections.Generic;

namespace Csla.Validation
{
    [Serializable]
    public class ValidationRules
    {
        private readonly object _target;
        private readonly List<KeyValuePair<RuleHandler, RuleArgs>> _rules = new List<KeyValuePair<RuleHandler, RuleArgs>>();
        private readonly BrokenRulesCollection _brokenRules = new BrokenRulesCollection();

        internal ValidationRules(object target)
        {
            _target = target;
        }

        internal BrokenRulesCollection BrokenRules { get { return _brokenRules; } }

        public void AddRule(RuleHandler handler, string propertyName)
        {
            AddRule(handler, new RuleArgs(propertyName));
        }

        public void AddRule(RuleHandler handler, RuleArgs args)
        {
            _rules.Add(new KeyValuePair<RuleHandler, RuleArgs>(handler, args));
        }

        /// <summary>Runs the rules of one property.</summary>
        internal void CheckRules(string propertyName)
        {
            foreach (KeyValuePair<RuleHandler, RuleArgs> rule in _rules)
                if (string.Equals(rule.Value.PropertyName, propertyName, StringComparison.OrdinalIgnoreCase))
                    Check(rule.Key, rule.Value);
        }

        /// <summary>Runs every rule.</summary>
        internal void CheckRules()
        {
            foreach (KeyValuePair<RuleHandler, RuleArgs> rule in _rules)
                Check(rule.Key, rule.Value);
        }

        private void Check(RuleHandler handler, RuleArgs args)
        {
            args.Description = "";
            string ruleName = "rule://" + handler.Method.Name + "/" + args.PropertyName;
            if (handler(_target, args))
                _brokenRules.SetMended(ruleName);
            else
                _brokenRules.SetBroken(new BrokenRule(ruleName, args.PropertyName, args.Description));
        }
    }
}
