// Stand-in for CSLA .NET's Csla.Validation.CommonRules: the ready-made rules the business objects
// add (a required string, a string's maximum length). Written for this program from its callers.
using System;
using System.Reflection;

namespace Csla.Validation
{
    public static class CommonRules
    {
        public static bool StringRequired(object target, RuleArgs e)
        {
            if (string.IsNullOrEmpty(PropertyText(target, e.PropertyName)))
            {
                e.Description = e.PropertyName + " required";
                return false;
            }
            return true;
        }

        public static bool StringMaxLength(object target, RuleArgs e)
        {
            int max = ((MaxLengthRuleArgs)e).MaxLength;
            string value = PropertyText(target, e.PropertyName);
            if (value != null && value.Length > max)
            {
                e.Description = e.PropertyName + " can not exceed " + max + " characters";
                return false;
            }
            return true;
        }

        private static string PropertyText(object target, string propertyName)
        {
            PropertyInfo property = target.GetType().GetProperty(propertyName,
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.IgnoreCase);
            if (property == null)
                throw new ArgumentException(target.GetType().Name + " has no property " + propertyName + ".");
            return Convert.ToString(property.GetValue(target, null));
        }

        [Serializable]
        public class MaxLengthRuleArgs : RuleArgs
        {
            private readonly int _maxLength;

            public MaxLengthRuleArgs(string propertyName, int maxLength) : base(propertyName)
            {
                _maxLength = maxLength;
            }

            public int MaxLength { get { return _maxLength; } }
        }
    }
}
