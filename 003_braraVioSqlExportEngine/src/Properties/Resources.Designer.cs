namespace braraVio.SqlExport.Engine.Properties {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.SqlExport.Engine.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        public static string Error_CopyOdbNotSupported {
            get {
                return ResourceManager.GetString("Error_CopyOdbNotSupported", resourceCulture);
            }
        }
        
        public static string Exception_SqlExportExceptionDefault {
            get {
                return ResourceManager.GetString("Exception_SqlExportExceptionDefault", resourceCulture);
            }
        }
        
        public static string Exception_VersionMismatch {
            get {
                return ResourceManager.GetString("Exception_VersionMismatch", resourceCulture);
            }
        }
        
        public static string SQLFUNCS {
            get {
                return ResourceManager.GetString("SQLFUNCS", resourceCulture);
            }
        }
        
        public static byte[] SQLFUNCS_1000 {
            get {
                object obj = ResourceManager.GetObject("SQLFUNCS_1000", resourceCulture);
                return ((byte[])(obj));
            }
        }

        public static string Test_ExportingIndexesForTable2 {
            get {
                return ResourceManager.GetString("Test_ExportingIndexesForTable2", resourceCulture);
            }
        }
        
        public static string Text_AssignedPermissions {
            get {
                return ResourceManager.GetString("Text_AssignedPermissions", resourceCulture);
            }
        }
        
        public static string Text_AssignedPermissionsToUser1 {
            get {
                return ResourceManager.GetString("Text_AssignedPermissionsToUser1", resourceCulture);
            }
        }
        
        public static string Text_AssignedSubPermissions1 {
            get {
                return ResourceManager.GetString("Text_AssignedSubPermissions1", resourceCulture);
            }
        }
        
        public static string Text_AssignedSubPermissionsSingle {
            get {
                return ResourceManager.GetString("Text_AssignedSubPermissionsSingle", resourceCulture);
            }
        }
        
        public static string Text_AssigningDatabasePermissions {
            get {
                return ResourceManager.GetString("Text_AssigningDatabasePermissions", resourceCulture);
            }
        }
        
        public static string Text_AssigningPermissions {
            get {
                return ResourceManager.GetString("Text_AssigningPermissions", resourceCulture);
            }
        }
        
        public static string Text_AssigningPermissionsToUser1 {
            get {
                return ResourceManager.GetString("Text_AssigningPermissionsToUser1", resourceCulture);
            }
        }
        
        public static string Text_BePatientUntilExport {
            get {
                return ResourceManager.GetString("Text_BePatientUntilExport", resourceCulture);
            }
        }
        
        public static string Text_ChangesWillBeRolledBack {
            get {
                return ResourceManager.GetString("Text_ChangesWillBeRolledBack", resourceCulture);
            }
        }
        
        public static string Text_CreateStatementsForIndexesExecuted {
            get {
                return ResourceManager.GetString("Text_CreateStatementsForIndexesExecuted", resourceCulture);
            }
        }
        
        public static string Text_CreateStatementsForStatisticsExecuted {
            get {
                return ResourceManager.GetString("Text_CreateStatementsForStatisticsExecuted", resourceCulture);
            }
        }
        
        public static string Text_CustomFunctionsSynchronized1 {
            get {
                return ResourceManager.GetString("Text_CustomFunctionsSynchronized1", resourceCulture);
            }
        }
        
        public static string Text_DebugModNoVersionCheck {
            get {
                return ResourceManager.GetString("Text_DebugModNoVersionCheck", resourceCulture);
            }
        }
        
        public static string Text_DefiningAutoCountTrigger {
            get {
                return ResourceManager.GetString("Text_DefiningAutoCountTrigger", resourceCulture);
            }
        }
        
        public static string Text_DefiningTrigger {
            get {
                return ResourceManager.GetString("Text_DefiningTrigger", resourceCulture);
            }
        }
        
        public static string Text_Document {
            get {
                return ResourceManager.GetString("Text_Document", resourceCulture);
            }
        }
        
        public static string Text_Documents {
            get {
                return ResourceManager.GetString("Text_Documents", resourceCulture);
            }
        }
        
        public static string Text_DocumentsDone {
            get {
                return ResourceManager.GetString("Text_DocumentsDone", resourceCulture);
            }
        }
        
        public static string Text_DocumentsExportVersion {
            get {
                return ResourceManager.GetString("Text_DocumentsExportVersion", resourceCulture);
            }
        }
        
        public static string Text_DocumentsTotal {
            get {
                return ResourceManager.GetString("Text_DocumentsTotal", resourceCulture);
            }
        }
        
        public static string Text_DropStatementsForIndexesExecuted {
            get {
                return ResourceManager.GetString("Text_DropStatementsForIndexesExecuted", resourceCulture);
            }
        }
        
        public static string Text_DropStatementsForStatisticsExecuted {
            get {
                return ResourceManager.GetString("Text_DropStatementsForStatisticsExecuted", resourceCulture);
            }
        }
        
        public static string Text_Duration {
            get {
                return ResourceManager.GetString("Text_Duration", resourceCulture);
            }
        }
        
        public static string Text_Error {
            get {
                return ResourceManager.GetString("Text_Error", resourceCulture);
            }
        }
        
        public static string Text_ErrorDescription {
            get {
                return ResourceManager.GetString("Text_ErrorDescription", resourceCulture);
            }
        }
        
        public static string Text_ErrorMessage {
            get {
                return ResourceManager.GetString("Text_ErrorMessage", resourceCulture);
            }
        }
        
        public static string Text_ErrorOccuredOnExport {
            get {
                return ResourceManager.GetString("Text_ErrorOccuredOnExport", resourceCulture);
            }
        }
        
        public static string Text_EstimatedTime {
            get {
                return ResourceManager.GetString("Text_EstimatedTime", resourceCulture);
            }
        }
        
        public static string Text_EstimatedTimeForExport {
            get {
                return ResourceManager.GetString("Text_EstimatedTimeForExport", resourceCulture);
            }
        }
        
        public static string Text_ExecFastExport {
            get {
                return ResourceManager.GetString("Text_ExecFastExport", resourceCulture);
            }
        }
        
        public static string Text_ExportedBinaryObject1 {
            get {
                return ResourceManager.GetString("Text_ExportedBinaryObject1", resourceCulture);
            }
        }
        
        public static string Text_ExportedBinaryObjects1 {
            get {
                return ResourceManager.GetString("Text_ExportedBinaryObjects1", resourceCulture);
            }
        }
        
        public static string Text_ExportedBinaryObjectsSingle {
            get {
                return ResourceManager.GetString("Text_ExportedBinaryObjectsSingle", resourceCulture);
            }
        }
        
        public static string Text_ExportedCustomFunction1 {
            get {
                return ResourceManager.GetString("Text_ExportedCustomFunction1", resourceCulture);
            }
        }
        
        public static string Text_ExportedDefaultElements2 {
            get {
                return ResourceManager.GetString("Text_ExportedDefaultElements2", resourceCulture);
            }
        }
        
        public static string Text_ExportedDefaultEntry1 {
            get {
                return ResourceManager.GetString("Text_ExportedDefaultEntry1", resourceCulture);
            }
        }
        
        public static string Text_ExportedElementsOfType2 {
            get {
                return ResourceManager.GetString("Text_ExportedElementsOfType2", resourceCulture);
            }
        }
        
        public static string Text_ExportedFields1 {
            get {
                return ResourceManager.GetString("Text_ExportedFields1", resourceCulture);
            }
        }
        
        public static string Text_ExportedFont1 {
            get {
                return ResourceManager.GetString("Text_ExportedFont1", resourceCulture);
            }
        }
        
        public static string Text_ExportedIndexesForTable2 {
            get {
                return ResourceManager.GetString("Text_ExportedIndexesForTable2", resourceCulture);
            }
        }
        
        public static string Text_ExportedLayoutFrames1 {
            get {
                return ResourceManager.GetString("Text_ExportedLayoutFrames1", resourceCulture);
            }
        }
        
        public static string Text_ExportedOneTenant {
            get {
                return ResourceManager.GetString("Text_ExportedOneTenant", resourceCulture);
            }
        }
        
        public static string Text_ExportedPermission1 {
            get {
                return ResourceManager.GetString("Text_ExportedPermission1", resourceCulture);
            }
        }
        
        public static string Text_ExportedPermissions1 {
            get {
                return ResourceManager.GetString("Text_ExportedPermissions1", resourceCulture);
            }
        }
        
        public static string Text_ExportedPermissionsSingle {
            get {
                return ResourceManager.GetString("Text_ExportedPermissionsSingle", resourceCulture);
            }
        }
        
        public static string Text_ExportedProperties1 {
            get {
                return ResourceManager.GetString("Text_ExportedProperties1", resourceCulture);
            }
        }
        
        public static string Text_ExportedPropertiesSingle {
            get {
                return ResourceManager.GetString("Text_ExportedPropertiesSingle", resourceCulture);
            }
        }
        
        public static string Text_ExportedProperty1 {
            get {
                return ResourceManager.GetString("Text_ExportedProperty1", resourceCulture);
            }
        }
        
        public static string Text_ExportedRelations1 {
            get {
                return ResourceManager.GetString("Text_ExportedRelations1", resourceCulture);
            }
        }
        
        public static string Text_ExportedSumExpressions1 {
            get {
                return ResourceManager.GetString("Text_ExportedSumExpressions1", resourceCulture);
            }
        }
        
        public static string Text_ExportedTable1 {
            get {
                return ResourceManager.GetString("Text_ExportedTable1", resourceCulture);
            }
        }
        
        public static string Text_ExportedTables1 {
            get {
                return ResourceManager.GetString("Text_ExportedTables1", resourceCulture);
            }
        }
        
        public static string Text_ExportedTenant1 {
            get {
                return ResourceManager.GetString("Text_ExportedTenant1", resourceCulture);
            }
        }
        
        public static string Text_ExportedTenants1 {
            get {
                return ResourceManager.GetString("Text_ExportedTenants1", resourceCulture);
            }
        }
        
        public static string Text_ExportedUser1 {
            get {
                return ResourceManager.GetString("Text_ExportedUser1", resourceCulture);
            }
        }
        
        public static string Text_ExportedUserMarkExpressions1 {
            get {
                return ResourceManager.GetString("Text_ExportedUserMarkExpressions1", resourceCulture);
            }
        }
        
        public static string Text_ExportedUserMarks1 {
            get {
                return ResourceManager.GetString("Text_ExportedUserMarks1", resourceCulture);
            }
        }
        
        public static string Text_ExportedUserMarkWithEntries2 {
            get {
                return ResourceManager.GetString("Text_ExportedUserMarkWithEntries2", resourceCulture);
            }
        }
        
        public static string Text_ExportedUsers1 {
            get {
                return ResourceManager.GetString("Text_ExportedUsers1", resourceCulture);
            }
        }
        
        public static string Text_ExportingBinaryObject1 {
            get {
                return ResourceManager.GetString("Text_ExportingBinaryObject1", resourceCulture);
            }
        }
        
        public static string Text_ExportingBinaryObjects {
            get {
                return ResourceManager.GetString("Text_ExportingBinaryObjects", resourceCulture);
            }
        }
        
        public static string Text_ExportingDefaultElements2 {
            get {
                return ResourceManager.GetString("Text_ExportingDefaultElements2", resourceCulture);
            }
        }
        
        public static string Text_ExportingDefaultEntry1 {
            get {
                return ResourceManager.GetString("Text_ExportingDefaultEntry1", resourceCulture);
            }
        }
        
        public static string Text_ExportingFields1 {
            get {
                return ResourceManager.GetString("Text_ExportingFields1", resourceCulture);
            }
        }
        
        public static string Text_ExportingFont1 {
            get {
                return ResourceManager.GetString("Text_ExportingFont1", resourceCulture);
            }
        }
        
        public static string Text_ExportingLayoutFrames1 {
            get {
                return ResourceManager.GetString("Text_ExportingLayoutFrames1", resourceCulture);
            }
        }
        
        public static string Text_ExportingOneTenant {
            get {
                return ResourceManager.GetString("Text_ExportingOneTenant", resourceCulture);
            }
        }
        
        public static string Text_ExportingPermission1 {
            get {
                return ResourceManager.GetString("Text_ExportingPermission1", resourceCulture);
            }
        }
        
        public static string Text_ExportingPermissions1 {
            get {
                return ResourceManager.GetString("Text_ExportingPermissions1", resourceCulture);
            }
        }
        
        public static string Text_ExportingPermissionsSingle {
            get {
                return ResourceManager.GetString("Text_ExportingPermissionsSingle", resourceCulture);
            }
        }
        
        public static string Text_ExportingPersistedVariable1 {
            get {
                return ResourceManager.GetString("Text_ExportingPersistedVariable1", resourceCulture);
            }
        }
        
        public static string Text_ExportingProperties1 {
            get {
                return ResourceManager.GetString("Text_ExportingProperties1", resourceCulture);
            }
        }
        
        public static string Text_ExportingPropertiesSingle {
            get {
                return ResourceManager.GetString("Text_ExportingPropertiesSingle", resourceCulture);
            }
        }
        
        public static string Text_ExportingProperty1 {
            get {
                return ResourceManager.GetString("Text_ExportingProperty1", resourceCulture);
            }
        }
        
        public static string Text_ExportingRelations1 {
            get {
                return ResourceManager.GetString("Text_ExportingRelations1", resourceCulture);
            }
        }
        
        public static string Text_ExportingSumExpressions1 {
            get {
                return ResourceManager.GetString("Text_ExportingSumExpressions1", resourceCulture);
            }
        }
        
        public static string Text_ExportingTable1 {
            get {
                return ResourceManager.GetString("Text_ExportingTable1", resourceCulture);
            }
        }
        
        public static string Text_ExportingTables1 {
            get {
                return ResourceManager.GetString("Text_ExportingTables1", resourceCulture);
            }
        }
        
        public static string Text_ExportingTenant1 {
            get {
                return ResourceManager.GetString("Text_ExportingTenant1", resourceCulture);
            }
        }
        
        public static string Text_ExportingTenants1 {
            get {
                return ResourceManager.GetString("Text_ExportingTenants1", resourceCulture);
            }
        }
        
        public static string Text_ExportingUser1 {
            get {
                return ResourceManager.GetString("Text_ExportingUser1", resourceCulture);
            }
        }
        
        public static string Text_ExportingUserMark1 {
            get {
                return ResourceManager.GetString("Text_ExportingUserMark1", resourceCulture);
            }
        }
        
        public static string Text_ExportingUserMarkExpressions1 {
            get {
                return ResourceManager.GetString("Text_ExportingUserMarkExpressions1", resourceCulture);
            }
        }
        
        public static string Text_ExportingUserMarks1 {
            get {
                return ResourceManager.GetString("Text_ExportingUserMarks1", resourceCulture);
            }
        }
        
        public static string Text_ExportingUsers1 {
            get {
                return ResourceManager.GetString("Text_ExportingUsers1", resourceCulture);
            }
        }
        
        public static string Text_ExportIsBeingCanceled {
            get {
                return ResourceManager.GetString("Text_ExportIsBeingCanceled", resourceCulture);
            }
        }
        
        public static string Text_ExportLicensesFinished {
            get {
                return ResourceManager.GetString("Text_ExportLicensesFinished", resourceCulture);
            }
        }
        
        public static string Text_ExportRecordsFromBraraVioDb {
            get {
                return ResourceManager.GetString("Text_ExportRecordsFromBraraVioDb", resourceCulture);
            }
        }
        
        public static string Text_ExportSuccessful {
            get {
                return ResourceManager.GetString("Text_ExportSuccessful", resourceCulture);
            }
        }
        
        public static string Text_Finished {
            get {
                return ResourceManager.GetString("Text_Finished", resourceCulture);
            }
        }
        
        public static string Text_Index {
            get {
                return ResourceManager.GetString("Text_Index", resourceCulture);
            }
        }
        
        public static string Text_IndexesNotBeingRebuilt {
            get {
                return ResourceManager.GetString("Text_IndexesNotBeingRebuilt", resourceCulture);
            }
        }
        
        public static string Text_LicenseExportedSingle {
            get {
                return ResourceManager.GetString("Text_LicenseExportedSingle", resourceCulture);
            }
        }
        
        public static string Text_LicensesExported1 {
            get {
                return ResourceManager.GetString("Text_LicensesExported1", resourceCulture);
            }
        }
        
        public static string Text_MappingPermission1 {
            get {
                return ResourceManager.GetString("Text_MappingPermission1", resourceCulture);
            }
        }
        
        public static string Text_MappingUserPermission1 {
            get {
                return ResourceManager.GetString("Text_MappingUserPermission1", resourceCulture);
            }
        }
        
        public static string Text_NotInstalled {
            get {
                return ResourceManager.GetString("Text_NotInstalled", resourceCulture);
            }
        }
        
        public static string Text_OrgDbOpenAllready {
            get {
                return ResourceManager.GetString("Text_OrgDbOpenAllready", resourceCulture);
            }
        }
        
        public static string Text_OrgDbOpenSource {
            get {
                return ResourceManager.GetString("Text_OrgDbOpenSource", resourceCulture);
            }
        }
        
        public static string Text_OrgDbVersionMismatch {
            get {
                return ResourceManager.GetString("Text_OrgDbVersionMismatch", resourceCulture);
            }
        }
        
        public static string Text_Path {
            get {
                return ResourceManager.GetString("Text_Path", resourceCulture);
            }
        }
        
        public static string Text_PermissionAssignedToRead1 {
            get {
                return ResourceManager.GetString("Text_PermissionAssignedToRead1", resourceCulture);
            }
        }
        
        public static string Text_PermissionAssignedToWrite1 {
            get {
                return ResourceManager.GetString("Text_PermissionAssignedToWrite1", resourceCulture);
            }
        }
        
        public static string Text_PermissionAssigningToRead1 {
            get {
                return ResourceManager.GetString("Text_PermissionAssigningToRead1", resourceCulture);
            }
        }
        
        public static string Text_PermissionAssigningToWrite1 {
            get {
                return ResourceManager.GetString("Text_PermissionAssigningToWrite1", resourceCulture);
            }
        }
        
        public static string Text_PermissionsAssigned1 {
            get {
                return ResourceManager.GetString("Text_PermissionsAssigned1", resourceCulture);
            }
        }
        
        public static string Text_PropertyNoName {
            get {
                return ResourceManager.GetString("Text_PropertyNoName", resourceCulture);
            }
        }
        
        public static string Text_ProtocolFile {
            get {
                return ResourceManager.GetString("Text_ProtocolFile", resourceCulture);
            }
        }
        
        public static string Text_ProtocolFileName {
            get {
                return ResourceManager.GetString("Text_ProtocolFileName", resourceCulture);
            }
        }
        
        public static string Text_ProtocolFileNameForMetadata {
            get {
                return ResourceManager.GetString("Text_ProtocolFileNameForMetadata", resourceCulture);
            }
        }
        
        public static string Text_RedoSetup {
            get {
                return ResourceManager.GetString("Text_RedoSetup", resourceCulture);
            }
        }
        
        public static string Text_ReinitializingConnection {
            get {
                return ResourceManager.GetString("Text_ReinitializingConnection", resourceCulture);
            }
        }
        
        public static string Text_RenamingTable {
            get {
                return ResourceManager.GetString("Text_RenamingTable", resourceCulture);
            }
        }
        
        public static string Text_RequiredSqlDatabaseToBig {
            get {
                return ResourceManager.GetString("Text_RequiredSqlDatabaseToBig", resourceCulture);
            }
        }
        
        public static string Text_SaveChangesToDb {
            get {
                return ResourceManager.GetString("Text_SaveChangesToDb", resourceCulture);
            }
        }
        
        public static string Text_SaveStructChangesToOdb {
            get {
                return ResourceManager.GetString("Text_SaveStructChangesToOdb", resourceCulture);
            }
        }
        
        public static string Text_SqlExportVersion {
            get {
                return ResourceManager.GetString("Text_SqlExportVersion", resourceCulture);
            }
        }
        
        public static string Text_SqlTransactionHasBeenCommitted {
            get {
                return ResourceManager.GetString("Text_SqlTransactionHasBeenCommitted", resourceCulture);
            }
        }
        
        public static string Text_Start {
            get {
                return ResourceManager.GetString("Text_Start", resourceCulture);
            }
        }
        
        public static string Text_StartingExportOnTable {
            get {
                return ResourceManager.GetString("Text_StartingExportOnTable", resourceCulture);
            }
        }
        
        public static string Text_StructuralChangesSuccessful {
            get {
                return ResourceManager.GetString("Text_StructuralChangesSuccessful", resourceCulture);
            }
        }
        
        public static string Text_SynchronizingCustomFunctions {
            get {
                return ResourceManager.GetString("Text_SynchronizingCustomFunctions", resourceCulture);
            }
        }
        
        public static string Text_SynchronizingLicenses {
            get {
                return ResourceManager.GetString("Text_SynchronizingLicenses", resourceCulture);
            }
        }
        
        public static string Text_SynchronizingSecurity {
            get {
                return ResourceManager.GetString("Text_SynchronizingSecurity", resourceCulture);
            }
        }
        
        public static string Text_SynchronizingTenants {
            get {
                return ResourceManager.GetString("Text_SynchronizingTenants", resourceCulture);
            }
        }
        
        public static string Text_Table {
            get {
                return ResourceManager.GetString("Text_Table", resourceCulture);
            }
        }
        
        public static string Text_TimeConsumed {
            get {
                return ResourceManager.GetString("Text_TimeConsumed", resourceCulture);
            }
        }
        
        public static string Text_UniqueIndexesCheckedForCorrectness {
            get {
                return ResourceManager.GetString("Text_UniqueIndexesCheckedForCorrectness", resourceCulture);
            }
        }
        
        public static string Text_Username {
            get {
                return ResourceManager.GetString("Text_Username", resourceCulture);
            }
        }
        
        public static string Text_ValidateVersions {
            get {
                return ResourceManager.GetString("Text_ValidateVersions", resourceCulture);
            }
        }
        
        public static string Text_WarningOccured {
            get {
                return ResourceManager.GetString("Text_WarningOccured", resourceCulture);
            }
        }
        
        public static string Text_WarningsOccured1 {
            get {
                return ResourceManager.GetString("Text_WarningsOccured1", resourceCulture);
            }
        }
        
        public static string Text_WorkspaceGroupsExported1 {
            get {
                return ResourceManager.GetString("Text_WorkspaceGroupsExported1", resourceCulture);
            }
        }
        
        public static string Text_WorkspaceGroupsExporting1 {
            get {
                return ResourceManager.GetString("Text_WorkspaceGroupsExporting1", resourceCulture);
            }
        }
        
        public static string Text_WorkspacesExported1 {
            get {
                return ResourceManager.GetString("Text_WorkspacesExported1", resourceCulture);
            }
        }
        
        public static string Text_WorkspacesExporting1 {
            get {
                return ResourceManager.GetString("Text_WorkspacesExporting1", resourceCulture);
            }
        }
    }
}
