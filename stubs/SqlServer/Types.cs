// Stand-in for Microsoft SQL Server: the SQL Server type of a result column, taken from the
// column's declared type in the schema, or for an expression from the values SQLite returned.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    static class Types
    {
        public static Column Describe(string name, string declared, IEnumerable<object> values)
        {
            var c = new Column { Name = name ?? "" };
            var m = Regex.Match(declared ?? "", @"^\s*(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?", RegexOptions.IgnoreCase);
            string type = m.Groups[1].Value.ToUpperInvariant();
            int size = m.Groups[2].Value == "" || m.Groups[2].Value.ToUpperInvariant() == "MAX" ? -1 : int.Parse(m.Groups[2].Value);
            switch (type)
            {
                case "INT": case "INTEGER": Set(c, ColumnKind.Int, 4); break;
                case "BIGINT": Set(c, ColumnKind.Int, 8); break;
                case "SMALLINT": Set(c, ColumnKind.Int, 2); break;
                case "TINYINT": Set(c, ColumnKind.Int, 1); break;
                case "BIT": Set(c, ColumnKind.Bit, 1); break;
                case "FLOAT": Set(c, ColumnKind.Float, 8); break;
                case "REAL": Set(c, ColumnKind.Float, 4); break;
                case "MONEY": case "SMALLMONEY": Set(c, ColumnKind.Money, 8); break;
                case "DECIMAL": case "NUMERIC":
                    Set(c, ColumnKind.Decimal, 17);
                    c.Precision = (byte)(size < 0 ? 18 : size);
                    c.Scale = (byte)(m.Groups[3].Value == "" ? 0 : int.Parse(m.Groups[3].Value));
                    break;
                case "DATETIME": case "SMALLDATETIME": case "DATE": case "DATETIME2": Set(c, ColumnKind.DateTime, 8); break;
                case "UNIQUEIDENTIFIER": Set(c, ColumnKind.Guid, 16); break;
                case "CHAR": case "VARCHAR": Set(c, ColumnKind.VarChar, size < 0 || size > 8000 ? -1 : size); break;
                case "TEXT": Set(c, ColumnKind.VarChar, -1); break;
                case "NCHAR": case "NVARCHAR": Set(c, ColumnKind.NVarChar, size < 0 || size > 4000 ? -1 : size); break;
                case "NTEXT": Set(c, ColumnKind.NVarChar, -1); break;
                case "BINARY": case "VARBINARY": Set(c, ColumnKind.VarBinary, size < 0 || size > 8000 ? -1 : size); break;
                case "IMAGE": Set(c, ColumnKind.VarBinary, -1); break;
                case "TIMESTAMP": case "ROWVERSION": Set(c, ColumnKind.VarBinary, 8); break;
                default: FromValues(c, values.Where(v => !(v is DBNull)).ToList()); break;
            }
            return c;
        }

        static void Set(Column c, ColumnKind kind, int size) { c.Kind = kind; c.Size = size; }

        /// <summary>
        /// An expression's type: whole numbers are int (bigint when too large), other numbers money
        /// (SUM and arithmetic over money columns), text in the date format a datetime, other text nvarchar.
        /// </summary>
        static void FromValues(Column c, List<object> values)
        {
            if (values.Count == 0 || values.All(v => v is long))
                Set(c, ColumnKind.Int, values.All(v => (long)v >= int.MinValue && (long)v <= int.MaxValue) ? 4 : 8);
            else if (values.All(v => v is long || v is double))
                Set(c, ColumnKind.Money, 8);
            else if (values.All(v => v is DateTime || v is string s && Regex.IsMatch(s, @"^\d{4}-\d\d-\d\d( \d\d:\d\d:\d\d(\.\d+)?)?$")))
                Set(c, ColumnKind.DateTime, 8);
            else if (values.All(v => v is byte[]))
                Set(c, ColumnKind.VarBinary, -1);
            else
                Set(c, ColumnKind.NVarChar, values.Max(v => Text(v).Length) > 4000 ? -1 : 4000);
        }

        /// <summary>A value read from SQLite as the .NET type the writer sends for the column, or DBNull.</summary>
        public static object Convert(Column c, object v)
        {
            if (v == null || v is DBNull) return DBNull.Value;
            try
            {
                switch (c.Kind)
                {
                    case ColumnKind.Int: return v is string s ? long.Parse(s, CultureInfo.InvariantCulture) : System.Convert.ToInt64(v);
                    case ColumnKind.Bit: return v is string b ? b != "0" && b.ToLowerInvariant() != "false" : System.Convert.ToBoolean(v);
                    case ColumnKind.Float: return System.Convert.ToDouble(v, CultureInfo.InvariantCulture);
                    case ColumnKind.Money:
                    case ColumnKind.Decimal: return System.Convert.ToDecimal(v, CultureInfo.InvariantCulture);
                    case ColumnKind.DateTime: return v is DateTime d ? d : DateTime.Parse(Text(v), CultureInfo.InvariantCulture);
                    case ColumnKind.Guid: return v is Guid g ? g : v is byte[] gb ? new Guid(gb) : new Guid(Text(v));
                    case ColumnKind.VarBinary: return v as byte[] ?? Tds.Ansi.GetBytes(Text(v));
                    default: return v is byte[] bytes ? Tds.Ansi.GetString(bytes) : Text(v);
                }
            }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            {
                return DBNull.Value;
            }
        }

        static string Text(object v) =>
            v is DateTime d ? d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : System.Convert.ToString(v, CultureInfo.InvariantCulture);
    }
}
