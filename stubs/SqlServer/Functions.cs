// Stand-in for Microsoft SQL Server: the T-SQL functions the program's SQL calls that SQLite has no
// match for, registered with Mono.Data.Sqlite (TSql renames LEFT, RIGHT, CONVERT and + to these).
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    static class Functions
    {
        public static void Register()
        {
            foreach (var t in new[] { typeof(Left), typeof(Right), typeof(Add), typeof(Convert) })
                SqliteFunction.RegisterFunction(t);
        }

        static bool IsNull(object v) => v == null || v is DBNull;

        static bool IsNumber(object v) => v is long || v is double;

        static object Number(string s)
        {
            if (long.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out long l)) return l;
            if (double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            return null;
        }

        [SqliteFunction(Name = "tsql_left", Arguments = 2, FuncType = FunctionType.Scalar)]
        class Left : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (IsNull(args[0]) || IsNull(args[1])) return DBNull.Value;
                string s = System.Convert.ToString(args[0], CultureInfo.InvariantCulture);
                return s.Substring(0, Math.Max(0, Math.Min(s.Length, System.Convert.ToInt32(args[1]))));
            }
        }

        [SqliteFunction(Name = "tsql_right", Arguments = 2, FuncType = FunctionType.Scalar)]
        class Right : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (IsNull(args[0]) || IsNull(args[1])) return DBNull.Value;
                string s = System.Convert.ToString(args[0], CultureInfo.InvariantCulture);
                int n = Math.Max(0, Math.Min(s.Length, System.Convert.ToInt32(args[1])));
                return s.Substring(s.Length - n);
            }
        }

        /// <summary>T-SQL +: numbers add, strings join (a number and numeric text add), NULL gives NULL.</summary>
        [SqliteFunction(Name = "tsql_add", Arguments = 2, FuncType = FunctionType.Scalar)]
        class Add : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                object a = args[0], b = args[1];
                if (IsNull(a) || IsNull(b)) return DBNull.Value;
                if (a is string sa && IsNumber(b)) a = Number(sa) ?? a;
                if (b is string sb && IsNumber(a)) b = Number(sb) ?? b;
                if (a is long la && b is long lb) return la + lb;
                if (IsNumber(a) && IsNumber(b)) return System.Convert.ToDouble(a) + System.Convert.ToDouble(b);
                if (a is byte[] ba && b is byte[] bb) return ba.Concat(bb).ToArray();
                return System.Convert.ToString(a, CultureInfo.InvariantCulture) + System.Convert.ToString(b, CultureInfo.InvariantCulture);
            }
        }

        /// <summary>CONVERT(type, value[, style]) for the types and styles the program uses.</summary>
        [SqliteFunction(Name = "tsql_convert", Arguments = -1, FuncType = FunctionType.Scalar)]
        class Convert : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                string type = ((string)args[0]).ToLowerInvariant();
                object v = args[1];
                int style = args.Length > 2 && !IsNull(args[2]) ? System.Convert.ToInt32(args[2]) : 0;
                if (IsNull(v)) return DBNull.Value;
                string baseType = type.Split('(')[0];
                int size = type.Contains("(") && int.TryParse(type.Split('(', ')')[1], out int n) ? n : -1;
                switch (baseType)
                {
                    case "char": case "nchar": case "varchar": case "nvarchar":
                        string s = v is byte[] bytes
                            ? (style == 1 ? "0x" : "") + string.Concat(bytes.Select(x => x.ToString("X2")))
                            : System.Convert.ToString(v, CultureInfo.InvariantCulture);
                        if (size >= 0 && s.Length > size) s = s.Substring(0, size);
                        return baseType.EndsWith("char") && !baseType.Contains("var") && size > 0 ? s.PadRight(size) : s;
                    case "int": case "bigint": case "smallint": case "tinyint": case "bit":
                        return v is string vs ? (object)System.Convert.ToInt64(Number(vs)) : System.Convert.ToInt64(v);
                    case "float": case "real": case "decimal": case "numeric": case "money":
                        return System.Convert.ToDouble(v is string vd ? Number(vd) : v);
                    case "datetime": case "date": case "smalldatetime":
                        return DateTime.Parse(System.Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                            .ToString(baseType == "date" ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                    default:
                        return v;
                }
            }
        }
    }
}
