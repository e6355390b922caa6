// Stand-in for the OrgDb server's members that the web client (076) reaches late-bound (VB binds a
// member that the interop interface lacks through the server's IDispatch): the field's value in an
// evaluation mode (the indexed property Field.SpecialValue(Mode)) and its default-value request, the
// database's transaction access and licence features (none), a table's Read (the current record
// read again), whether its current record has detail records and their deletion, mark and delete
// permission, an index's key on the current record and its request; and a Find that is not to fail
// (ORGDB_NAV_NOEOF), as the alarm list seeks a user's alarm keys: it stops on the first key that
// sorts after the one sought. The file grants what the stand-in grants elsewhere: every permission.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class FieldImpl
    {
        public object SpecialValue(OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ) => ((Field)this).get_SpecialValue(Mode);

        public ParserRequest DefaultValuePrq => ((Field)this).get_DefaultValuePrq();

        public PersistVar LookupValues => ((Field)this).get_LookupValues();
    }

    public partial class DatabaseClass
    {
        public Access Access => get_Access();

        // A licence question: the stand-in holds no licence, so no feature is licensed.
        public bool LicenseHasFeature(string bstrFeatureCode) => get_LicenseHasFeature(bstrFeatureCode);
    }

    internal sealed partial class TableImpl
    {
        public void Read()
        {
            var oid = RecordOid;
            if (!string.IsNullOrEmpty(oid)) FindOid(oid);
        }

        /// <summary>The current record has detail records (076 asks before "Detaildatensatz löschen" and after a save).</summary>
        public bool DetailRecords => CurrentDetails().Any();

        public bool CanDeleteDetail => DetailRecords;

        // "Detaildatensatz löschen": the detail records of the current record are deleted; the record
        // itself stays current (076's caller neither moves the cursor nor rebinds the list).
        public void DeleteDetail()
        {
            foreach (var (table, record) in CurrentDetails().ToList())
            {
                table.KeepCounters(record);
                record.Remove();
            }
            Db.File.Changed();
        }

        // The records of each table whose keyed relation has this one as master, whose detail key is the
        // current record's master key.
        private IEnumerable<(TableImpl, XElement)> CurrentDetails() => Eof ? Enumerable.Empty<(TableImpl, XElement)>() :
            Db.File.Section("relations").Elements("relation").Where(r => string.Equals((string)r.Attribute("master"), Name, StringComparison.OrdinalIgnoreCase)
                && r.Attribute("masterIndex") != null && r.Attribute("detailIndex") != null).SelectMany(r =>
            {
                var detail = TableNamed((string)r.Attribute("detail"));
                var key = Convert.ToString(ValueOf(Current, IndexField((string)r.Attribute("masterIndex"))), CultureInfo.InvariantCulture);
                var field = detail.IndexField((string)r.Attribute("detailIndex"));
                return detail.Element.Elements("record").Where(d => string.Equals(Convert.ToString(ValueOf(d, field), CultureInfo.InvariantCulture), key, StringComparison.OrdinalIgnoreCase)).Select(d => (detail, d));
            });

        public bool CanMark => true;

        // The navigation bar's delete button: whether the current record may be deleted.
        bool _Table.CanDelete => !Eof;

        private bool FindNext(object varKey)
        {
            var key = Convert.ToString(varKey, CultureInfo.InvariantCulture);
            return MoveTo(r => string.Compare(IndexKey(r, ActiveIndexName), key, StringComparison.OrdinalIgnoreCase) >= 0);
        }
    }

    internal sealed partial class IndexImpl
    {
        public object CurrentValue => Table.Eof ? null : Table.IndexKey(Table.Current, Name);

        public ParserRequest ParserRequest => ((Index)this).ParserRequest;
    }
}
