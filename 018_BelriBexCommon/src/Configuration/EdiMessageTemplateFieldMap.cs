namespace BelriBex.Common.Configuration
{
    /// <summary>
    /// One token of an EDI message template and the value that replaces it.
    /// </summary>
    public class EdiMessageTemplateFieldMap
    {
        public EdiMessageTemplateFieldMap()
        {
        }

        public EdiMessageTemplateFieldMap(string templateField, string fieldValue)
        {
            TemplateField = templateField;
            FieldValue = fieldValue;
        }

        public string TemplateField { get; set; }

        public string FieldValue { get; set; }
    }
}
