// Stand-in for the OrgDb server's members that the web client (076) reaches late-bound (VB binds a
// member that the interop interface lacks through the server's IDispatch): the field's value in an
// evaluation mode (the indexed property Field.SpecialValue(Mode)) and its default-value request, the
// database's transaction access and licence features (none), a table's Read (the current record
// read again), its detail state and a detail's release from its master, mark and delete permission,
// an index's key on the current record and its request; and a Find that is not to fail
// (ORGDB_NAV_NOEOF), as the alarm list seeks a user's alarm keys: it stops on the first key that
// sorts after the one sought. The file grants what the stand-in grants elsewhere: every permission.
using System;
using System.Globalization;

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

        /// <summary>The table shows the detail records of a master's current record.</summary>
        public bool DetailRecords => ActiveMaster != null;

        public bool CanDeleteDetail => DetailRecords;

        // "Detaildatensatz löschen": the current record stops being a detail of the master's current
        // record (its detail key is removed) and leaves the shown records; unlike Delete it stays in
        // the table (076's caller reads RecordOid after the call, where it takes it before a Delete).
        public void DeleteDetail()
        {
            Buffer = null;
            if (Eof || KeyedMasterRelation == null) return;
            CellOf(Current, IndexField((string)KeyedMasterRelation.Attribute("detailIndex")))?.Remove();
            Db.File.Changed();
        }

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
