// Stand-in for Outlook's item filters (Items.Find/Restrict, Folder.GetTable): the Jet form
// "[Start] >= '01.01.2024 00:00' AND [orgID] = '7'" and the DASL form
// "@SQL=\"http://schemas.microsoft.com/mapi/string/{...}/orgID\" = '7'": comparisons of a property
// with a quoted value, joined by AND, OR, NOT and parentheses.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    internal sealed class ItemFilter
    {
        private readonly List<string> _tokens;
        private int _position;

        private ItemFilter(string filter)
        {
            _tokens = Regex.Matches(filter, @"\[[^\]]*\]|""[^""]*""|'[^']*'|<>|<=|>=|[=<>()]|[^\s=<>()]+")
                .Cast<Match>().Select(m => m.Value).ToList();
        }

        public static Func<OutlookItem, bool> Parse(string filter)
        {
            if (string.IsNullOrWhiteSpace(filter)) return item => true;
            filter = filter.Trim();
            if (filter.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase)) filter = filter.Substring(5);
            var parser = new ItemFilter(filter);
            var predicate = parser.Or();
            if (parser._position != parser._tokens.Count) throw new ArgumentException("The filter is not valid: " + filter);
            return predicate;
        }

        private string Peek => _position < _tokens.Count ? _tokens[_position] : null;
        private string Next() => _position < _tokens.Count ? _tokens[_position++] : throw new ArgumentException("The filter ends too early.");
        private bool Accept(string word) { if (string.Equals(Peek, word, StringComparison.OrdinalIgnoreCase)) { _position++; return true; } return false; }

        private Func<OutlookItem, bool> Or()
        {
            var left = And();
            while (Accept("OR")) { var l = left; var r = And(); left = i => l(i) || r(i); }
            return left;
        }

        private Func<OutlookItem, bool> And()
        {
            var left = Unary();
            while (Accept("AND")) { var l = left; var r = Unary(); left = i => l(i) && r(i); }
            return left;
        }

        private Func<OutlookItem, bool> Unary()
        {
            if (Accept("NOT")) { var inner = Unary(); return i => !inner(i); }
            if (Accept("(")) { var inner = Or(); if (!Accept(")")) throw new ArgumentException("A parenthesis is not closed."); return inner; }
            var property = Unquote(Next());
            var op = Next().ToUpperInvariant();
            var literal = Unquote(Next());
            // A property the item lacks reads null and so compares as empty text here, whereas
            // Outlook rejects a Jet filter that names an unknown property.
            return item => Compare(item.GetValueByName(property), op, literal);
        }

        private static string Unquote(string token)
            => token.Length >= 2 && (token[0] == '[' || token[0] == '"' || token[0] == '\'') ? token.Substring(1, token.Length - 2) : token;

        private static bool Compare(object value, string op, string literal)
        {
            int order;
            // Dates are compared as local times in both filter forms, while Outlook reads the
            // dates of a DASL (@SQL=) filter as UTC.
            if (value is DateTime date && TryDate(literal, out var other)) order = date.CompareTo(other);
            else if (value is int || value is double) order = Convert.ToDouble(value).CompareTo(double.Parse(literal, CultureInfo.InvariantCulture));
            else if (value is bool flag) order = flag.CompareTo(literal == "1" || string.Equals(literal, "true", StringComparison.OrdinalIgnoreCase));
            else if (op == "LIKE") return Regex.IsMatch(Convert.ToString(value) ?? "", "^" + Regex.Escape(literal).Replace("%", ".*") + "$", RegexOptions.IgnoreCase);
            else order = string.Compare(Convert.ToString(value, CultureInfo.CurrentCulture) ?? "", literal, StringComparison.OrdinalIgnoreCase);
            switch (op)
            {
                case "=": return order == 0;
                case "<>": return order != 0;
                case "<": return order < 0;
                case ">": return order > 0;
                case "<=": return order <= 0;
                case ">=": return order >= 0;
                default: throw new ArgumentException("Unknown comparison " + op);
            }
        }

        // Outlook reads a filter's dates by the regional settings of Windows; the stand-in's are
        // German ones: the day comes first ("03/04/2025" and "03.04.2025" are the 3rd of April).
        private static readonly string[] DayFirst = { "dd/MM/yyyy", "dd.MM.yyyy", "dd/MM/yyyy HH:mm", "dd.MM.yyyy HH:mm", "dd/MM/yyyy HH:mm:ss", "dd.MM.yyyy HH:mm:ss", "d/M/yyyy", "d.M.yyyy" };

        private static bool TryDate(string text, out DateTime date)
            => DateTime.TryParseExact(text, DayFirst, CultureInfo.InvariantCulture, DateTimeStyles.None, out date)
               || DateTime.TryParse(text, new CultureInfo("de-DE"), DateTimeStyles.None, out date)
               || DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out date);
    }
}
