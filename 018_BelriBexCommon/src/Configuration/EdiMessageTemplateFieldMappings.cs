/*
 * Stores EDI template field maps keyed by each map's TemplateField, so each field has at most one
 * map; adding a repeat throws, updating replaces, and removing deletes by that key.
 */
namespace BelriBex.Common.Configuration
{
    #region USING DIRECTIVES
    using System;
    using System.Collections;
    using System.Collections.Generic;
    #endregion

    public class EdiMessageTemplateFieldMappings
    {
        Dictionary<string, EdiMessageTemplateFieldMap> _fieldMappings;

        public EdiMessageTemplateFieldMappings()
        {
            _fieldMappings = new Dictionary<string, EdiMessageTemplateFieldMap>();
        }

        public void AddFieldMapping(EdiMessageTemplateFieldMap fieldMap)
        {
            string key = fieldMap.TemplateField;

            if (!_fieldMappings.ContainsKey(key))
            {
                _fieldMappings.Add(key, fieldMap);
            }
            else
            {
                // A second map for the same TemplateField is rejected rather than overwriting the
                // first.
                string message = string.Format("Duplicate field mapping for TemplateField: {0}", fieldMap.TemplateField);
                throw new ArgumentException(message);
            }
        }

        public void RemoveFieldMapping(EdiMessageTemplateFieldMap fieldMap)
        {
            string key = fieldMap.TemplateField;

            // Matches on TemplateField only, so whatever map holds that field is removed; an
            // absent key is ignored.
            if (_fieldMappings.ContainsKey(key))
            {
                _fieldMappings.Remove(key);
            }
        }

        public void UpdateFieldMapping(EdiMessageTemplateFieldMap fieldMap)
        {
            string key = fieldMap.TemplateField;

            if (_fieldMappings.ContainsKey(key))
            {
                // Removing first lets the Add below insert or replace without hitting its
                // duplicate check.
                _fieldMappings.Remove(key);
            }

            this.AddFieldMapping(fieldMap);
        }

        public EdiMessageTemplateFieldMap this[string templateField]
        {
            get
            {
                // Throws KeyNotFoundException when no map has this field.
                return _fieldMappings[templateField];
            }
            set
            {
                // The index argument is ignored: the value goes under its own TemplateField, and
                // an existing key throws as in AddFieldMapping.
                this.AddFieldMapping(value);
            }
        }

        public IEnumerator GetEnumerator()
        {
            // Yields only the maps, not their keys.
            foreach (KeyValuePair<string, EdiMessageTemplateFieldMap> kvp in _fieldMappings)
            {
                yield return kvp.Value;
            }
        }
    }
}
