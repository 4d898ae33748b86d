// Stand-in for Microsoft SQL Server: the stored procedures of the practice database, read from
// schema/procedures.sql ("CREATE PROCEDURE name @a type, @b type = default AS body", ending at GO).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    class Procedure
    {
        public string Name;
        /// <summary>Parameter names (no @) with their default, null when required.</summary>
        public List<KeyValuePair<string, object>> Parameters = new List<KeyValuePair<string, object>>();
        public string Body;

        static readonly Dictionary<string, Procedure> all = Load();

        /// <summary>Finds a procedure by name; "dbo." and [brackets] in the name are ignored.</summary>
        public static Procedure Find(string name)
        {
            all.TryGetValue(name.Replace("[", "").Replace("]", "").Split('.').Last(), out Procedure p);
            return p;
        }

        static Dictionary<string, Procedure> Load()
        {
            var result = new Dictionary<string, Procedure>(StringComparer.OrdinalIgnoreCase);
            string text = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "procedures.sql"));
            foreach (string chunk in Regex.Split(text, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            {
                var m = Regex.Match(chunk, @"CREATE\s+PROCEDURE\s+(?:dbo\.)?(\w+)(.*?)\bAS\b(.*)", RegexOptions.Singleline | RegexOptions.IgnoreCase);
                if (!m.Success) continue;
                var p = new Procedure { Name = m.Groups[1].Value, Body = m.Groups[3].Value };
                foreach (Match a in Regex.Matches(m.Groups[2].Value, @"@(\w+)[^,=]*(?:=\s*('[^']*'|[-\w.]+))?"))
                {
                    string d = a.Groups[2].Value;
                    object value = !a.Groups[2].Success ? null : d.StartsWith("'") ? d.Trim('\'')
                        : d.Equals("NULL", StringComparison.OrdinalIgnoreCase) ? (object)DBNull.Value : long.Parse(d);
                    p.Parameters.Add(new KeyValuePair<string, object>(a.Groups[1].Value, value));
                }
                result[p.Name] = p;
            }
            return result;
        }
    }
}
