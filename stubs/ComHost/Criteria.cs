// Part of the COM host stand-in: the filter text that servers take (ADO's Filter and Find, the
// PIM's Restrict and Find): "[Name] op value" terms joined with AND / OR (AND binds tighter),
// op one of = <> < > <= >= LIKE; a value is 'text', "text", #date#, a number, TRUE/FALSE or NULL.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace ComHost
{
    /// <summary>
    /// Parse reads the text one term at a time with an anchored pattern and turns each value into
    /// text, a date, a double, a bool or null. It adds each term's test to the current AND group
    /// and starts a new group after OR, and a record passes when every test of some group holds.
    /// Null equals only null. LIKE takes * or % for any run and _ for one character, ignoring case.
    /// </summary>
    public static class Criteria
    {
        static readonly Regex term = new Regex(
            @"^\s*\[?(?<name>[\w ]+?)\]?\s*(?<op><=|>=|<>|=|<|>|\bLIKE\b)\s*(?<value>'(?:[^']|'')*'|""(?:[^""]|"""")*""|#[^#]*#|[-+]?\d+(\.\d+)?|TRUE|FALSE|NULL)\s*(?<join>\bAND\b|\bOR\b|$)",
            RegexOptions.IgnoreCase);

        /// <summary>A test of a record whose values are read through get(name); throws Fault on bad text.</summary>
        public static Func<Func<string, object>, bool> Parse(string text, int hr)
        {
            var ors = new List<List<Func<Func<string, object>, bool>>> { new List<Func<Func<string, object>, bool>>() };
            string rest = text;
            while (rest.Trim().Length > 0)
            {
                Match m = term.Match(rest);
                if (!m.Success) throw new Fault(hr, "Invalid filter: " + text);
                string name = m.Groups["name"].Value.Trim(), op = m.Groups["op"].Value.ToUpperInvariant();
                object value = Literal(m.Groups["value"].Value);
                ors[ors.Count - 1].Add(get => Test(get(name), op, value));
                if (m.Groups["join"].Value.Equals("OR", StringComparison.OrdinalIgnoreCase)) ors.Add(new List<Func<Func<string, object>, bool>>());
                rest = rest.Substring(m.Length);
            }
            return get => ors.Any(and => and.All(t => t(get)));
        }

        static object Literal(string v)
        {
            if (v.StartsWith("'")) return v.Substring(1, v.Length - 2).Replace("''", "'");
            if (v.StartsWith("\"")) return v.Substring(1, v.Length - 2).Replace("\"\"", "\"");
            if (v.StartsWith("#")) return DateTime.Parse(v.Trim('#'), CultureInfo.InvariantCulture);
            if (v.Equals("NULL", StringComparison.OrdinalIgnoreCase)) return null;
            if (v.Equals("TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (v.Equals("FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            return double.Parse(v, CultureInfo.InvariantCulture);
        }

        static bool Test(object field, string op, object value)
        {
            if (field is DBNull) field = null;
            if (value == null || field == null)
                return op == "=" ? field == value : op == "<>" && (field == null) != (value == null);
            if (op == "LIKE")
                return Regex.IsMatch(field.ToString(), "^" + Regex.Escape(value.ToString()).Replace(@"\*", ".*").Replace("%", ".*").Replace("_", ".") + "$", RegexOptions.IgnoreCase);
            int c = Compare(field, value);
            switch (op)
            {
                case "=": return c == 0;
                case "<>": return c != 0;
                case "<": return c < 0;
                case ">": return c > 0;
                case "<=": return c <= 0;
                default: return c >= 0;
            }
        }

        /// <summary>Orders two values: numbers as numbers, dates as dates, else as text ignoring case.</summary>
        public static int Compare(object a, object b)
        {
            if (a == null || a is DBNull) return b == null || b is DBNull ? 0 : -1;
            if (b == null || b is DBNull) return 1;
            if (a is DateTime || b is DateTime)
                return Convert.ToDateTime(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDateTime(b, CultureInfo.InvariantCulture));
            if (a is bool || b is bool) return Convert.ToBoolean(a).CompareTo(Convert.ToBoolean(b));
            if (IsNumber(a) && IsNumber(b))
                return Convert.ToDouble(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(b, CultureInfo.InvariantCulture));
            return string.Compare(a.ToString(), b.ToString(), StringComparison.OrdinalIgnoreCase);
        }

        static bool IsNumber(object v)
        {
            double d;
            return !(v is string) || double.TryParse((string)v, NumberStyles.Float, CultureInfo.InvariantCulture, out d);
        }
    }
}
