// Stand-in: the members of the OrgDb server's interfaces that no caller uses. They are not part of
// the stand-in and throw NotSupportedException.
namespace braraVio.Interop.DbServer
{
    using System;

    public partial class AccessClass
    {
        void _Access.BeginTransaction1() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    public partial class DatabaseClass
    {
        void _Database.Analyse(string bstrRootPath) => throw NotSupported();
        void _Database.BeginRead() => throw NotSupported();
        void _Database.BeginTransaction1() => throw NotSupported();
        void _Database.Commit1() => throw NotSupported();
        void _Database.Compact(bool bReindexAllTables) => throw NotSupported();
        void _Database.ConvertToKeyStorage() => throw NotSupported();
        void _Database.ConvertToSql(string bstrConnectionString) => throw NotSupported();
        void _Database.Create(string bstrFileName, int lcid, string bstrUserName, string bstrPassword, string bstrLicense) => throw NotSupported();
        void _Database.CreateFromTemplate(string bstrTemplateFileName, string bstrNewFileName, string bstrUserName, string bstrPassword, string bstrLicense) => throw NotSupported();
        void _Database.Drop() => throw NotSupported();
        void _Database.EndRead() => throw NotSupported();
        Permission _Database.get_DefaultReadPermission() => throw NotSupported();
        Permission _Database.get_DefaultWritePermission() => throw NotSupported();
        ParserRequest _Database.get_TitlePrq() => throw NotSupported();
        void _Database.GetJournalOptions(out string pbstrJournalPath, out int plJournalSize) => throw NotSupported();
        bool _Database.IsPermitted(object varPermission) => throw NotSupported();
        void _Database.MakeSqlStructureConsistent(OrgDbMakeConsistentOptionsEnum Options) => throw NotSupported();
        void _Database.MakeSqlStructureConsistent1() => throw NotSupported();
        Database _Database.NewSession1() => throw NotSupported();
        void _Database.Reconnect(OrgDbReconnectTypesEnum Type) => throw NotSupported();
        void _Database.Rollback1() => throw NotSupported();
        void _Database.set_DefaultReadPermission(object ppDefaultReadPermission) => throw NotSupported();
        void _Database.set_DefaultWritePermission(object ppDefaultWritePermission) => throw NotSupported();
        void _Database.set_ReadPermission(object ppPermission) => throw NotSupported();
        void _Database.set_TitlePrq(object ppTitlePrq) => throw NotSupported();
        void _Database.set_WritePermission(object ppPermission) => throw NotSupported();
        void _Database.SetJournalOptions(string bstrJournalPath, int lJournalSize) => throw NotSupported();
        void _Database.Shutdown(global::System.DateTime Timeout, bool bRetainThisSession) => throw NotSupported();
        /// <summary>
        /// Attaching or detaching a handler for any database event throws NotSupportedException in
        /// this stub. On a COM interop event interface, add_ and remove_ instead connect or
        /// disconnect the handler through the server's connection point.
        /// </summary>
        void DatabaseEventsDisp_Event.add_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_Error(DatabaseEventsDisp_ErrorEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_Progress(DatabaseEventsDisp_ProgressEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.add_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_Error(DatabaseEventsDisp_ErrorEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_Progress(DatabaseEventsDisp_ProgressEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1) => throw NotSupported();
        void DatabaseEventsDisp_Event.remove_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class DocumentImpl
    {
        void Document._GetInfo(out OrgDbDocTypesEnum pType, out string pbstrUserClassId, out string pbstrLinkName, out string pbstrPackageName, out bool pbIsUrl) => throw NotSupported();
        object Document._OleObject { get => throw NotSupported(); }
        string Document._RecordOid { get => throw NotSupported(); }
        string Document._UserClassId { get => throw NotSupported(); }
        Document Document.Clone() => throw NotSupported();
        void Document.Close1() => throw NotSupported();
        bool Document.Dirty { get => throw NotSupported(); }
        void Document.DoVerb1(OrgDbStdVerbsEnum VerbId) => throw NotSupported();
        User Document.get_Owner() => throw NotSupported();
        Permission Document.get_ReadPermission() => throw NotSupported();
        Permission Document.get_WritePermission() => throw NotSupported();
        string Document.HostAppName { set => throw NotSupported(); }
        object Document.OleObject { get => throw NotSupported(); }
        Documents Document.Parent { get => throw NotSupported(); }
        object Document.Picture { get => throw NotSupported(); }
        string Document.ProgId { get => throw NotSupported(); }
        void Document.Refresh() => throw NotSupported();
        void Document.Save() => throw NotSupported();
        void Document.set_Owner(object ppOwner) => throw NotSupported();
        void Document.set_ReadPermission(object ppPermission) => throw NotSupported();
        void Document.set_WritePermission(object ppPermission) => throw NotSupported();
        string Document.UserClassId { get => throw NotSupported(); }
        Verbs Document.Verbs { get => throw NotSupported(); }
        bool Document.Visible { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class DocumentsImpl
    {
        global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() => throw NotSupported();
        Document Documents._CreateDocumentFromDataObject(object punkDataObject) => throw NotSupported();
        int Documents.Count { get => throw NotSupported(); }
        Document Documents.CreateDocument(string bstrServer) => throw NotSupported();
        Document Documents.CreateDocumentFromClipboard() => throw NotSupported();
        global::System.Collections.IEnumerator Documents.GetEnumerator() => throw NotSupported();
        Document Documents.Open(object varOid) => throw NotSupported();
        Database Documents.Parent { get => throw NotSupported(); }
        void Documents.Refresh() => throw NotSupported();
        void Documents.SaveAll(string bstrDestFolder) => throw NotSupported();
        Document Documents.this[object varItem] { get => throw NotSupported(); }
        int OrgCollection.Count { get => throw NotSupported(); }
        global::System.Collections.IEnumerator OrgCollection.GetEnumerator() => throw NotSupported();
        int OrgDbCollection.Count { get => throw NotSupported(); }
        global::System.Collections.IEnumerator OrgDbCollection.GetEnumerator() => throw NotSupported();
        void OrgDbCollection.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class CustomFunctionImpl
    {
        string CustomFunction.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        void CustomFunction.Drop() => throw NotSupported();
        int CustomFunction.ErrorNumber { get => throw NotSupported(); }
        int CustomFunction.ErrorPosition { get => throw NotSupported(); }
        string CustomFunction.SourceCode { get => SourceCode; set => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class CoreFunctionImpl
    {
        string CoreFunction._Oid { get => throw NotSupported(); }
        CoreFunctions CoreFunction.Parent { get => throw NotSupported(); }
        global::System.Array CoreFunction.ArgumentNames { get => throw NotSupported(); }
        int CoreFunction.ItemIndex { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class CustomFunctionsImpl
    {
        CustomFunction CustomFunctions.Create(string bstrSourceCode) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class EmptyItemsImpl
    {
        OrgDbUserActivityEnum ActiveLicenses.Activity { get => throw NotSupported(); }
        void ActiveLicenses.Add(object varLicense) => throw NotSupported();
        bool ActiveLicenses.IsMember(object varLicense) => throw NotSupported();
        User ActiveLicenses.Parent { get => throw NotSupported(); }
        void ActiveLicenses.Remove(object varLicense) => throw NotSupported();
        License ActiveLicenses.this[object varItem] { get => throw NotSupported(); }
        BinaryObject BinaryObjects.Create(string bstrName) => throw NotSupported();
        Database BinaryObjects.Parent { get => throw NotSupported(); }
        BinaryObject BinaryObjects.this[object varItem] { get => throw NotSupported(); }
        SumExpression SumExpressions.Append(string bstrTitle, object varParserRequestSum, object varParserRequestGroupBy, object varParserRequestCondition, OrgDbSumEnum Options) => throw NotSupported();
        SumExpression SumExpressions.Append1(string bstrTitle, ParserRequest pPrqSum, ParserRequest pPrqGroupBy, ParserRequest pPrqCondition, OrgDbSumEnum Options) => throw NotSupported();
        SumExpression SumExpressions.Create(int lIndex, string bstrTitle, object varParserRequestSum, object varParserRequestGroupBy, object varParserRequestCondition, OrgDbSumEnum Options) => throw NotSupported();
        SumExpression SumExpressions.Create1(int lIndex, string bstrTitle, ParserRequest pPrqSum, ParserRequest pPrqGroupBy, ParserRequest pPrqCondition, OrgDbSumEnum Options) => throw NotSupported();
        Table SumExpressions.Parent { get => throw NotSupported(); }
        void SumExpressions.SetOrder(ref global::System.Array ppsaIndexes) => throw NotSupported();
        SumExpression SumExpressions.this[object varItem] { get => throw NotSupported(); }
        UserMarkExpression UserMarkExpressions.Append(string bstrTitle, object varParserRequest, Table pMarkingTable) => throw NotSupported();
        UserMarkExpression UserMarkExpressions.Append1(string bstrTitle, ParserRequest pParserRequest, Table pMarkingTable) => throw NotSupported();
        UserMarkExpression UserMarkExpressions.Create(int lIndex, string bstrTitle, object varParserRequest, Table pMarkingTable) => throw NotSupported();
        UserMarkExpression UserMarkExpressions.Create1(int lIndex, string bstrTitle, ParserRequest pParserRequest, Table pMarkingTable) => throw NotSupported();
        Table UserMarkExpressions.Parent { get => throw NotSupported(); }
        void UserMarkExpressions.SetOrder(ref global::System.Array ppsaIndexes) => throw NotSupported();
        UserMark UserMarks.Create(string bstrTitle, OrgDbUserMarksEnum Options) => throw NotSupported();
        Table UserMarks.Parent { get => throw NotSupported(); }
        UserMark UserMarks.this[object varItem] { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class FieldImpl
    {
        string Field.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        ParserRequest Field.DefaultValuePrq1 { set => throw NotSupported(); }
        Document Field.get_SpecialValueAsDocument(OrgDbFieldEvalModesEnum Mode) => throw NotSupported();
        object Field.LookupValueList { get => throw NotSupported(); }
        void Field.Modify(string bstrName, OrgDbFieldTypesEnum Type, int lStringLength) => throw NotSupported();
        ParserRequest Field.SaveCheckErrorMessagePrq1 { set => throw NotSupported(); }
        ParserRequest Field.SaveCheckPrq1 { set => throw NotSupported(); }
        ParserRequest Field.SaveValuePrq1 { set => throw NotSupported(); }
        void Field.SelectLookupIndex(int lIndex) => throw NotSupported();
        void Field.SelectLookupValue(object varValue) => throw NotSupported();
        void Field.set_DefaultValuePrq(object ppParserRequest) => throw NotSupported();
        void Field.set_LookupValues(object ppPersistVar) => throw NotSupported();
        void Field.set_ReadPermission(object ppPermission) => throw NotSupported();
        void Field.set_SaveCheckErrorMessagePrq(object ppParserRequest) => throw NotSupported();
        void Field.set_SaveCheckPrq(object ppParserRequest) => throw NotSupported();
        void Field.set_SaveValuePrq(object ppParserRequest) => throw NotSupported();
        void Field.set_WritePermission(object ppPermission) => throw NotSupported();
        string Field.SqlExpression { get => throw NotSupported(); }
        object Field.this[bool bStrict] { get => throw NotSupported(); }
        Document Field.ValueAsDocument { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class FieldsImpl
    {
        Field Fields.Create(string bstrName, OrgDbFieldTypesEnum Type, int lStringLength) => throw NotSupported();
        void OrgDbCollection.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class IndexesImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class LicensesImpl
    {
        License Licenses.Create(string bstrLicenseKey) => throw NotSupported();
        License Licenses.DbLicense { get => throw NotSupported(); }
        int Licenses.IndexOfItem(object varItem) => throw NotSupported();
        Database Licenses.Parent { get => throw NotSupported(); }
        void Licenses.Refresh() => throw NotSupported();
        void OrgDbCollection.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class ParserImpl
    {
        ParserRequest _Parser.CreateRequest1(string bstrExpr) => throw NotSupported();
        /// <summary>
        /// Subscribing to the parser's ClientText or MsgBox events throws here. A COM interop event
        /// interface would attach the handler through the connection point instead.
        /// </summary>
        event ParserEventsDisp_ClientTextEventHandler ParserEventsDisp_Event.ClientText { add => throw NotSupported(); remove => throw NotSupported(); }
        event ParserEventsDisp_MsgBoxEventHandler ParserEventsDisp_Event.MsgBox { add => throw NotSupported(); remove => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class ParserRequestImpl
    {
        object ParserRequest._EvaluateDummy() => throw NotSupported();
        bool ParserRequest.Deterministic { get => throw NotSupported(); }
        object ParserRequest.Evaluate1() => throw NotSupported();
        bool ParserRequest.get_UsesCoreFunction(object varCoreFunction) => throw NotSupported();
        bool ParserRequest.get_UsesCustomFunction(object varCustomFunction) => throw NotSupported();
        bool ParserRequest.get_UsesPersistVar(object varPersistVar) => throw NotSupported();
        global::System.Array ParserRequest.UsedCoreFunctions { get => throw NotSupported(); }
        bool ParserRequest.UsesAnyField { get => throw NotSupported(); }
        global::System.Array ParserRequest.UsedCustomFunctions { get => throw NotSupported(); }
        global::System.Array ParserRequest.UsedPersistVars { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    public partial class PersistVarClass
    {
        void _PersistVar.set_ParserRequest(object ppParserRequest) => throw NotSupported();
        /// <summary>
        /// Attaching or detaching a handler for the persisted variable's Changed event throws here,
        /// where a COM interop event interface would connect or disconnect it.
        /// </summary>
        void PersistVarEventsDisp_Event.add_Changed(PersistVarEventsDisp_ChangedEventHandler A_1) => throw NotSupported();
        void PersistVarEventsDisp_Event.remove_Changed(PersistVarEventsDisp_ChangedEventHandler A_1) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class PersistVarsImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        PersistVar PersistVars.Create1(string bstrName, object varValue) => throw NotSupported();
        PersistVar PersistVars.Create2(string bstrName, object varValue, Table pTable, ParserRequest pParserRequest) => throw NotSupported();
        int PersistVars.IndexOfItem(object varItem) => throw NotSupported();
        Parser PersistVars.Parent { get => throw NotSupported(); }
        void PersistVars.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class PropertiesImpl
    {
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class PropertyImpl
    {
        string Property._Oid { get => throw NotSupported(); }
        string Property.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        int Property.ItemIndex { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class RelatedRelationsImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        Table RelatedRelations.Parent { get => throw NotSupported(); }
        void RelatedRelations.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class RelationImpl
    {
        string Relation.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        void Relation.Drop() => throw NotSupported();
        Relations Relation.Parent { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class RelationsImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        Relation Relations.Create(Index pMasterIndex, Index pDetailIndex, bool bPrimary) => throw NotSupported();
        int Relations.IndexOfItem(object varItem) => throw NotSupported();
        Database Relations.Parent { get => throw NotSupported(); }
        void Relations.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class TableImpl
    {
        global::System.Array _Table.GetValues3(ref global::System.Array ppsaFieldsAndPrqs, int lRecCount, OrgDbGetValuesEnum Options) => throw NotSupported();
        void _Table.set_FilterPrq(object ppParserRequest) => throw NotSupported();
        void _Table.SetFilterPrq(object varParserRequest, OrgDbNavEnum Nav) => throw NotSupported();
        /// <summary>
        /// Each table event accessor throws on add and on remove. A COM interop event interface
        /// would hook the handler to the server's connection point instead.
        /// </summary>
        event TableEventsDisp_BeforeDeleteEventHandler TableEventsDisp_Event.BeforeDelete { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_BeforeInsertEventHandler TableEventsDisp_Event.BeforeInsert { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_BeforeWriteEventHandler TableEventsDisp_Event.BeforeWrite { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_LookupValueListChangedEventHandler TableEventsDisp_Event.LookupValueListChanged { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_ModifyingFieldsEventHandler TableEventsDisp_Event.ModifyingFields { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_ReindexingEventHandler TableEventsDisp_Event.Reindexing { add => throw NotSupported(); remove => throw NotSupported(); }
        event TableEventsDisp_SearchingTextEventHandler TableEventsDisp_Event.SearchingText { add => throw NotSupported(); remove => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class TablesImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        Table Tables.Connect(string bstrName, string bstrCommand, int lOptions) => throw NotSupported();
        Table Tables.Create(string bstrName) => throw NotSupported();
        void Tables.FireChangedEvents() => throw NotSupported();
        Table Tables.ImportDbf(string bstrDbfFileName, string bstrTableName) => throw NotSupported();
        int Tables.IndexOfItem(object varItem) => throw NotSupported();
        void Tables.Refresh() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class TenantImpl
    {
        string Tenant.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        void Tenant.Drop() => throw NotSupported();
        void Tenant.set_Permission(object ppPermission) => throw NotSupported();
        void Tenant.set_TitlePrq(object ppTitlePrq) => throw NotSupported();
        AuthorizedUsers Tenant.Users { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class TenantsImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        Tenant Tenants.Append(string bstrName) => throw NotSupported();
        Tenant Tenants.Create(object lIndex, string bstrName) => throw NotSupported();
        Tenant Tenants.Create1(string bstrName) => throw NotSupported();
        int Tenants.IndexOfItem(object varItem) => throw NotSupported();
        Database Tenants.Parent { get => throw NotSupported(); }
        void Tenants.Refresh() => throw NotSupported();
        void Tenants.SetOrder(ref global::System.Array ppsaTenants) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class UserImpl
    {
        string User._Oid { get => throw NotSupported(); }
        OrgDbUserActivityEnum User.Activity1 { get => throw NotSupported(); set => throw NotSupported(); }
        string User.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        string User.DisplayName1 { get => throw NotSupported(); }
        void User.Drop() => throw NotSupported();
        bool User.IsCurrentUser { get => throw NotSupported(); }
        int User.ItemIndex { get => throw NotSupported(); }
        int User.PasswordCode { get => throw NotSupported(); set => throw NotSupported(); }
        GrantedPermissions User.Permissions1 { get => throw NotSupported(); }
        PermittedTenants User.Tenants1 { get => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class UsersImpl
    {
        void OrgDbCollection.Refresh() => throw NotSupported();
        User Users.Create(string bstrName, OrgDbUserActivityEnum Activity) => throw NotSupported();
        User Users.Create1(string bstrName, bool bActive) => throw NotSupported();
        int Users.IndexOfItem(object varItem) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }
}
