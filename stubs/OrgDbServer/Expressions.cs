// Stand-in for the OrgDb parser's expressions beyond one literal or field reference, as the Outlook
// sync's record filters and mail templates write them: comparisons (=, <>, <, >, <=, >=, Like),
// AND, OR, NOT, parentheses, + and & on text and numbers, - and * on numbers and dates (a date counts
// as its OLE day number), and the functions StringToDate,
// DateToDouble, DoubleToDate, DateTimeSerial(y, m, d, h, min, s), Iif, LCase, UCase, Trim, Now, Date,
// Len, Translation("id", "param"), Marked("Table"), EMail() and EMailPerson() (the EMail field of
// Adressen or Ansprechpartner), DocCreationTime/DocModificationTime("Table", "Field"),
// FormatDatumZeitStandard, FormatPostAdresse (the current address's postal lines) and AlarmKey (the
// key of an alarm index, which holds the done flag, so a done record leaves the user's alarms); a function
// that the file defines (or another call that the stand-in's parser reads) may be an operand. Each
// operand that is a literal or a field reference is resolved as the rest of the stand-in resolves it
// (Items.cs), on the record the request is evaluated for. A GetValues condition may also be given as
// text. Tables may be written, and have masters when a relation names them as detail.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class OrgDbExpression
    {
        private static readonly string[] Functions = { "STRINGTODATE", "DATETODOUBLE", "IIF", "LCASE", "UCASE", "TRIM", "NOW", "DATE", "LEN", "TRANSLATION", "MARKED", "EMAIL", "EMAILPERSON",
            "DATETIMESERIAL", "DOUBLETODATE", "FORMATDATUMZEITSTANDARD", "DOCMODIFICATIONTIME", "DOCCREATIONTIME", "FORMATPOSTADRESSE", "ALARMKEY" };
        private readonly ParserRequestImpl _request;
        private readonly List<string> _tokens;
        private int _position;

        private OrgDbExpression(ParserRequestImpl request, string expression)
        {
            _request = request;
            _tokens = Regex.Matches(expression, @"""[^""]*""|'[^']*'|<>|<=|>=|[=<>()+&,*-]|[^\s=<>()+&,*""'-]+")
                .Cast<Match>().Select(m => m.Value).ToList();
        }

        /// <summary>
        /// Evaluates an expression with operators or functions; a single operand is left to the caller.
        /// </summary>
        internal static bool TryEvaluate(ParserRequestImpl request, string expression, out object value)
        {
            value = null;
            var parser = new OrgDbExpression(request, expression);
            if (parser._tokens.Count < 2) return false;
            // One call of a function that is no core function is left to the caller (Items.cs).
            if (char.IsLetter(parser._tokens[0][0]) && parser._tokens[1] == "(" && !Functions.Contains(parser._tokens[0].ToUpperInvariant()) && parser.CallEnd(1) == parser._tokens.Count - 1) return false;
            value = parser.Or();
            if (parser._position != parser._tokens.Count) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "The stand-in's parser cannot read '" + expression + "'");
            return true;
        }

        private string Peek => _position < _tokens.Count ? _tokens[_position] : null;
        private bool Accept(string token) { if (string.Equals(Peek, token, StringComparison.OrdinalIgnoreCase)) { _position++; return true; } return false; }
        private string Next() => _position < _tokens.Count ? _tokens[_position++] : throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "The expression ends too early.");

        private object Or()
        {
            var left = And();
            while (Accept("OR")) { var right = And(); left = Truth(left) || Truth(right); }
            return left;
        }

        private object And()
        {
            var left = Not();
            while (Accept("AND")) { var right = Not(); left = Truth(left) && Truth(right); }
            return left;
        }

        private object Not() => Accept("NOT") ? (object)!Truth(Not()) : Comparison();

        private object Comparison()
        {
            var left = Sum();
            var op = Peek?.ToUpperInvariant();
            if (op != "=" && op != "<>" && op != "<" && op != ">" && op != "<=" && op != ">=" && op != "LIKE") return left;
            _position++;
            var right = Sum();
            if (op == "LIKE")
                return Regex.IsMatch(Convert.ToString(left, CultureInfo.InvariantCulture) ?? "",
                    "^" + Regex.Escape(Convert.ToString(right, CultureInfo.InvariantCulture) ?? "").Replace("\\*", ".*").Replace("\\?", ".").Replace("%", ".*") + "$", RegexOptions.IgnoreCase);
            var order = Compare(left, right);
            switch (op)
            {
                case "=": return order == 0;
                case "<>": return order != 0;
                case "<": return order < 0;
                case ">": return order > 0;
                case "<=": return order <= 0;
                default: return order >= 0;
            }
        }

        private object Sum()
        {
            var left = Product();
            while (Peek == "+" || Peek == "&" || Peek == "-")
            {
                var op = Next();
                var right = Product();
                left = op != "&" && IsNumber(left) && IsNumber(right)
                    ? (object)(op == "+" ? Number(left) + Number(right) : Number(left) - Number(right))
                    : Convert.ToString(left, CultureInfo.InvariantCulture) + Convert.ToString(right, CultureInfo.InvariantCulture);
            }
            return left;
        }

        private object Product()
        {
            var left = Unary();
            while (Accept("*")) left = Number(left) * Number(Unary());
            return left;
        }

        private object Unary() => Accept("-") ? (object)(-Number(Unary())) : Primary();

        private object Primary()
        {
            if (Accept("("))
            {
                var inner = Or();
                if (!Accept(")")) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "A parenthesis is not closed.");
                return inner;
            }
            var start = _position;
            var token = Next();
            if (Accept("("))
            {
                var arguments = new List<object>();
                if (!Accept(")"))
                {
                    do arguments.Add(Or()); while (Accept(","));
                    if (!Accept(")")) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "A function call is not closed.");
                }
                // A function of the file or another of the stand-in's parser: the call resolved as it stands.
                return Functions.Contains(token.ToUpperInvariant()) ? Call(token, arguments)
                    : Resolve(string.Concat(_tokens.Skip(start).Take(_position - start)));
            }
            // A literal or a field reference: resolved by the stand-in's parser on the same record.
            return Resolve(token);
        }

        private object Resolve(string expression) => new ParserRequestImpl((ParserImpl)_request.Parent, expression) { Table = _request.Table, Checking = _request.Checking }.Resolve();

        // The token that closes the parenthesis opened at the given token.
        private int CallEnd(int open)
        {
            for (int i = open, depth = 0; i < _tokens.Count; i++)
                if ((depth += _tokens[i] == "(" ? 1 : _tokens[i] == ")" ? -1 : 0) == 0) return i;
            return -1;
        }

        private object Call(string name, IList<object> arguments)
        {
            var db = ((ParserImpl)_request.Parent).Db;
            switch (name.ToUpperInvariant())
            {
                case "STRINGTODATE":
                    // By the format, or else (a date written out with its time) as a date of the current culture.
                    var text = Convert.ToString(arguments[0], CultureInfo.InvariantCulture);
                    return DateTime.TryParseExact(text, Convert.ToString(arguments[1], CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, out var exact)
                        ? exact : DateTime.Parse(text, CultureInfo.CurrentCulture);
                case "DATETODOUBLE":
                    return arguments[0] is DateTime date ? date.ToOADate() : 0.0;
                case "IIF":
                    return Truth(arguments[0]) ? arguments[1] : arguments[2];
                case "LCASE":
                    return Convert.ToString(arguments[0], CultureInfo.InvariantCulture)?.ToLowerInvariant();
                case "UCASE":
                    return Convert.ToString(arguments[0], CultureInfo.InvariantCulture)?.ToUpperInvariant();
                case "TRIM":
                    return Convert.ToString(arguments[0], CultureInfo.InvariantCulture)?.Trim();
                case "NOW":
                    return DateTime.Now;
                case "DATE":
                    return DateTime.Today;
                case "LEN":
                    return (Convert.ToString(arguments[0], CultureInfo.InvariantCulture) ?? "").Length;
                case "ALARMKEY":
                    // AlarmKey(user, done, date, warning minutes), as 076's alarm list builds the key it seeks: the user in 30
                    // upper-case characters, 1 when done else 0, the alarm time (the date less the warning) as yyyyMMddHHmm, the warning in 5 digits.
                    var warning = (int)Number(arguments[3]);
                    return (Convert.ToString(arguments[0], CultureInfo.InvariantCulture) ?? "").ToUpperInvariant().PadRight(30).Substring(0, 30) + (Truth(arguments[1]) ? "1" : "0")
                        + (Date(arguments[2])?.AddMinutes(-warning).ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture) ?? new string('0', 12)) + warning.ToString("00000", CultureInfo.InvariantCulture);
                case "TRANSLATION":
                    // The text of <translations><translation name="id">text %1</translation></translations>, %1 the parameter; none: empty.
                    var translation = OrgDbFile.Named(db.File.Section("translations"), "translation", Convert.ToString(arguments[0], CultureInfo.InvariantCulture));
                    return translation == null ? "" : translation.Value.Replace("%1", arguments.Count > 1 ? Convert.ToString(arguments[1], CultureInfo.InvariantCulture) : "");
                case "MARKED":
                    // The current user's mark on the table's current record (the record being evaluated).
                    return ((TableImpl)db.Tables[Convert.ToString(arguments[0], CultureInfo.InvariantCulture)]).CurrentMarked;
                case "EMAIL":
                    return FieldOf(db, "Adressen", "EMail");
                case "EMAILPERSON":
                    return FieldOf(db, "Ansprechpartner", "EMail");
                case "DATETIMESERIAL":
                    return new DateTime(Convert.ToInt32(arguments[0], CultureInfo.InvariantCulture), Convert.ToInt32(arguments[1], CultureInfo.InvariantCulture), Convert.ToInt32(arguments[2], CultureInfo.InvariantCulture),
                        Convert.ToInt32(arguments[3], CultureInfo.InvariantCulture), Convert.ToInt32(arguments[4], CultureInfo.InvariantCulture), Convert.ToInt32(arguments[5], CultureInfo.InvariantCulture));
                case "DOUBLETODATE":
                    return DateTime.FromOADate(Number(arguments[0]));
                case "FORMATDATUMZEITSTANDARD":
                    // Date and time in the standard (ISO) form, as 076's technical info compares it: 1601-01-01 01:00:00.
                    return arguments[0] is DateTime time ? time.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : "";
                case "DOCMODIFICATIONTIME":
                case "DOCCREATIONTIME":
                    // The dates of the document in a field ("Table", "Field") of the table's current record.
                    var document = (Document)db.Tables[Convert.ToString(arguments[0], CultureInfo.InvariantCulture)].Fields[Convert.ToString(arguments[1], CultureInfo.InvariantCulture)].Document;
                    return document == null ? null : (object)(name.ToUpperInvariant() == "DOCCREATIONTIME" ? document.CreationTime : document.ModificationTime);
                case "FORMATPOSTADRESSE":
                    // The postal lines of the current address, one a line: name, street, postcode and town, from the
                    // fields that Adressen has; asked as 076's calendar form asks: FormatPostAdresse(0, False).
                    return string.Join("\r\n", new[] { new[] { "Vorname", "Name" }, new[] { "Strasse" }, new[] { "PLZ", "Ort" } }
                        .Select(line => string.Join(" ", line.Select(field => Convert.ToString(FieldOf(db, "Adressen", field), CultureInfo.InvariantCulture)).Where(v => !string.IsNullOrEmpty(v))))
                        .Where(line => line != ""));
                default:
                    throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "The stand-in's parser knows no function '" + name + "'");
            }
        }

        // A field (the e-mail address, the postal lines) of the current address or contact person; empty where the file has no such field.
        private static object FieldOf(DatabaseClass db, string table, string field)
            => db.Tables.IsItem(table) && db.Tables[table].Fields.IsItem(field) ? db.Tables[table].Fields[field].Value : "";

        private static bool Truth(object value) => value is bool flag ? flag : value != null && Convert.ToDouble(value, CultureInfo.InvariantCulture) != 0;

        private static bool IsNumber(object value) => value is int || value is long || value is double || value is decimal || value is float || value is DateTime;

        private static double Number(object value) => value is DateTime date ? date.ToOADate() : value == null ? 0 : Convert.ToDouble(value, CultureInfo.InvariantCulture);

        private static int Compare(object left, object right)
        {
            if (left is DateTime || right is DateTime)
                return Nullable.Compare(Date(left), Date(right));
            if (IsNumber(left) && IsNumber(right))
                return Number(left).CompareTo(Number(right));
            if (left is bool || right is bool)
                return Truth(left).CompareTo(Truth(right));
            return string.Compare(Convert.ToString(left, CultureInfo.InvariantCulture) ?? "", Convert.ToString(right, CultureInfo.InvariantCulture) ?? "", StringComparison.OrdinalIgnoreCase);
        }

        private static DateTime? Date(object value)
            => value is DateTime date ? date
             : value is double number ? DateTime.FromOADate(number)
             : DateTime.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, out var parsed) ? parsed : (DateTime?)null;
    }

    internal sealed partial class TableImpl
    {
        // The file holds no permissions: every table may be written; it has masters when a relation names it as detail.
        bool _Table.CanWrite => true;
        bool _Table.MasterTables => MasterRelations.Count > 0;
        internal bool CurrentMarked => Current is System.Xml.Linq.XElement record && IsMarked(record);

        // The record that a request is evaluated on for GetValues, per thread: the table's own cursor
        // stays where its callers put it, whichever thread reads values meanwhile.
        [ThreadStatic] private static Dictionary<TableImpl, System.Xml.Linq.XElement> _evaluated;
        internal System.Xml.Linq.XElement Evaluated => _evaluated != null && _evaluated.TryGetValue(this, out var record) ? record : null;

        internal T EvaluateAt<T>(System.Xml.Linq.XElement record, Func<T> evaluate)
        {
            _evaluated = _evaluated ?? new Dictionary<TableImpl, System.Xml.Linq.XElement>();
            var previous = Evaluated;
            _evaluated[this] = record;
            try { return evaluate(); }
            finally { if (previous == null) _evaluated.Remove(this); else _evaluated[this] = previous; }
        }

        // A GetValues condition given as text is read as a request of this table's session.
        internal object ConditionRequest(object condition)
            => condition is string text && !string.IsNullOrWhiteSpace(text) ? new ParserRequestImpl(new ParserImpl(Db), text) { Table = this } : condition;
    }
}
