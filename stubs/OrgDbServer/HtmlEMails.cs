// Stand-in for the OrgDb server's members that the HTML e-mail add-ons (004, 029, 039, 040) call
// beyond the rest of the stand-in: a user's public properties (the <properties> of the user in the
// file), the current user's mark on a record (a record lists the users who marked it:
// <record oid="..." marks="ADMIN">), GetValues of parser requests under a condition, and in the
// parser the core function ActiveTenant() (the active tenant's name) and the comparison a=b of two
// expressions (true when both give the same text).
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class UserImpl
    {
        public Properties PublicProperties => Properties;
    }

    internal sealed partial class TableImpl
    {
        private XElement StoredCurrent => Eof ? null : Element.Elements("record").FirstOrDefault(r => (string)r.Attribute("oid") == RecordOid);

        public bool Marked
        {
            get => StoredCurrent is XElement record && MarkedBy(record).Contains(Db.Users.CurrentUser.Name, StringComparer.OrdinalIgnoreCase);
            set
            {
                SetMark(StoredCurrent ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "No current record in table " + Name), value);
                Db.File.Changed();
            }
        }

        public void ToggleMark() => Marked = !Marked;

        private static string[] MarkedBy(XElement record) => ((string)record.Attribute("marks") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

        // The current user's mark on the record set or cleared; the other users' marks stay.
        private void SetMark(XElement record, bool value)
        {
            var users = MarkedBy(record).Where(u => !string.Equals(u, Db.UserName, StringComparison.OrdinalIgnoreCase)).ToList();
            if (value) users.Add(Db.UserName);
            record.SetAttributeValue("marks", users.Count == 0 ? null : string.Join(" ", users));
        }
    }

    internal sealed partial class TableImpl
    {
        // A column of GetValues is a field or a parser request; a request is evaluated with this table on the record.
        private object ValueAt(object fieldOrRequest, XElement record) =>
            fieldOrRequest is FieldImpl field ? field.CellValue(record) : At(record, () => ((ParserRequestImpl)fieldOrRequest).ResolveFor(this));

        // The condition of GetValues: a parser request that is true for the record; without one every record counts.
        private bool Meets(object condition, XElement record) =>
            !(condition is ParserRequestImpl request) || At(record, () => Convert.ToBoolean(request.ResolveFor(this), CultureInfo.InvariantCulture));

        private T At<T>(XElement record, Func<T> evaluate)
            => EvaluateAt(record, evaluate);   // on this thread only (Expressions.cs)
    }

    internal sealed partial class ParserRequestImpl
    {
        internal object ResolveFor(TableImpl table) => new ParserRequestImpl(_parser, Expression) { Table = table }.Resolve();

        private bool TryResolveMore(string e, out object value)
        {
            value = null;
            if (e == "ActiveTenant()")
            {
                value = _parser.Db.Tables.get_ActiveTenant()?.Name ?? "";
                return true;
            }
            int equals = TopLevelEquals(e);
            if (equals <= 0) return false;
            var left = new ParserRequestImpl(_parser, e.Substring(0, equals)) { Table = Table }.Resolve();
            var right = new ParserRequestImpl(_parser, e.Substring(equals + 1)) { Table = Table }.Resolve();
            value = string.Equals(Convert.ToString(left, CultureInfo.InvariantCulture), Convert.ToString(right, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase);
            return true;
        }

        // The first '=' outside quotes that is no part of <=, >= or <>.
        private static int TopLevelEquals(string e)
        {
            char quote = '\0';
            for (int i = 0; i < e.Length; i++)
            {
                char c = e[i];
                if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '"' || c == '\'') quote = c;
                else if (c == '=' && i > 0 && e[i - 1] != '<' && e[i - 1] != '>' && e[i - 1] != '!' && (i + 1 == e.Length || e[i + 1] != '=')) return i;
            }
            return -1;
        }
    }
}
