/*
 * Shared names and sizes for the SQL objects the export creates. They cover the prefixes that mark
 * generated triggers, constraints, defaults, indexes and columns, the internal tables and their
 * columns, and the bracket pair used for quoted identifiers.
 */
namespace braraVio.SqlExport.Engine;
public static class Definitions
{
	public const string AOL_FULLTEXT = "FT";
	public const string FC_RECPERM = "DSB";
	public const string SQLEXPORT_OPTIONS_PROP_NAME = "OrgSqlExport_Options";
	/// <summary>
	/// The internal table names and the record-number, record-OID and tenant column names start
	/// with this prefix. Names built with BRARAVIO_INDEX_FIELD_PREFIX (__Org__) start with it too,
	/// so a test for this prefix also matches them; the trigger, constraint, default, special-index
	/// and temp prefixes do not.
	/// </summary>
	public const string BRARAVIO_PREFIX = "__Org_";
	public const string BRARAVIO_TRIGGER_PREFIX = "__OrgT_";
	public const string BRARAVIO_CONSTRAINT_PREFIX = "__OrgC_";
	public const string BRARAVIO_DEFAULT_PREFIX = "__OrgD_";
	public const string BRARAVIO_SPECIAL_INDEX_PREFIX = "__OrgS_";
	public const string BRARAVIO_INDEX_FIELD_PREFIX = "__Org__";
	public const string BRARAVIO_TEMP_FIELD_PREFIX = "__OrgU_";
	/// <summary>
	/// Trigger names are built as trigger prefix plus table name plus suffix; for example, table
	/// Orders gives __OrgT_Orders_Redundant. Cascade names also place the record-permission base
	/// before the table name and end in _Cascade.
	/// </summary>
	public const string REDUNDANT_SUFFIX = "_Redundant";
	public const string CASCADE_SUFFIX = "_Cascade";

	public const string RECORDOID_FIELD_NAME = "__Org_RecordOID";
	/// <summary>
	/// The generated triggers select, join and number rows by this column.
	/// </summary>
	public const string RECORDNO_FIELD_NAME = "__Org_RecordNo";

	public const string RECORDTENANT_FIELD_NAME = "__Org_Tenants";
	public const string RECORDTENANT_FIELD_TYPE = "int";


	public const string READUSERLIST_BASE = "ReadUser_";
	public const string READPERMLIST_BASE = "ReadPerm_";
	/// <summary>
	/// The int, its string form and the nvarchar(256) column type all state the same length and
	/// must be changed together.
	/// </summary>
	public const int READLIST_FIELD_STRINGLENGTH = 256;
	public const string READLIST_FIELD_STRINGLENGTH_STRING = "256";
	public const string READLIST_FIELD_TYPE = "nvarchar(256)";

	/// <summary>
	/// These index names are the special-index prefix followed by RecordOID and RecordNo.
	/// </summary>
	public const string RECORDOID_INDEX_NAME = "__OrgS_RecordOID";
	public const string RECORDNO_INDEX_NAME = "__OrgS_RecordNo";


	public const string DOCUMENT_TABLE_NAME = "__Org_Documents";
	public const string DOCUMENT_OID_FIELD_NAME = "DocOid";
	public const string DOCUMENT_DATA_FIELD_NAME = "DocData";
	public const string DOCUMENT_LINK_FIELD_NAME = "DocLink";
	public const string DOCUMENT_HEADER_FIELD_NAME_OLD = "DocHeader";
	public const string DOCUMENT_SESSION_OID_FIELD_NAME = "DocSessionOid";
	public const string DOCUMENT_CREATION_TIME_FIELD_NAME = "DocCreationTime";
	public const string DOCUMENT_MODIFICATION_TIME_FIELD_NAME = "DocModificationTime";
	public const string DOCUMENT_USER_CLSID_FIELD_NAME = "DocUserClsID";
	public const string DOCUMENT_TYPE_FIELD_NAME = "DocType";
	public const string DOCUMENT_OWNER_FIELD_NAME = "DocOwner";
	public const string DOCUMENT_READPERMISSION_FIELD_NAME = "DocReadPermission";
	public const string DOCUMENT_WRITEPERMISSION_FIELD_NAME = "DocWritePermission";
	public const string DOCUMENT_EXTENSION_FIELD_NAME = "DocExtension";
	public const short DOCUMENT_EXTENSION_FIELD_LENGTH = 256;
	public const string DOCUMENT_TEXT_FIELD_NAME = "DocText";
	public const string DOCUMENT_TEXT_MODIFICATION_TIME_FIELD_NAME = "DocTextModificationTime";
	public const string DOCUMENT_EXTENSION_TRIGGER_NAME_OLD = "__Org_DocExtension";


	public const string TENANTINDEX_TABLE_NAME = "__Org_TenantIndex";
	public const string TENANTINDEX_TENANT_OID_FIELD_NAME = "TenantOid";
	public const string TENANTINDEX_TABLE_OID_FIELD_NAME = "TableOid";
	public const string TENANTINDEX_COOKIE_FIELD_NAME = "Cookie";
	public const string TENANTINDEX_INDEX_NAME = "PK_TenantIndex_Table";


	/// <summary>
	/// This has the same text as RECORDTENANT_FIELD_NAME, so the tenants table and the per-record
	/// tenant column share one name.
	/// </summary>
	public const string TENANTS_TABLE_NAME = "__Org_Tenants";
	public const string TENANTS_COOKIE_FIELD_NAME = "Cookie";
	public const string TENANTS_RECORDNO_FIELD_NAME = "RecordNo";
	public const int INCLUDE_NEW_TENANTS_COOKIE = 0;
	public const string INCLUDE_NEW_TENANTS_GUID = "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}";

	public const string USERMARKINDEX_TABLE_NAME = "__Org_UserMarkIndex";
	public const string USERMARKINDEX_USER_OID_FIELD_NAME = "UserOid";
	public const string USERMARKINDEX_TABLE_OID_FIELD_NAME = "TableOid";
	public const string USERMARKINDEX_COOKIE_FIELD_NAME = "Cookie";
	public const string USERMARKINDEX_INDEX_NAME = "PK_UserMarkIndex_Table";

	public const string USERMARKS_TABLE_NAME = "__Org_UserMarks2";
	public const string USERMARKS_COOKIE_FIELD_NAME = "Cookie";
	public const string USERMARKS_RECORDNO_FIELD_NAME = "RecordNo";

	public const string SESSIONS_TABLE_NAME = "__Org_Sessions";
	public const string SESSIONS_ROW_NO_FIELD_NAME = "SessionRowNo";
	public const string SESSIONS_SESSION_OID_FIELD_NAME = "SessionOid";
	public const string SESSIONS_LOGINTIME_FIELD_NAME = "LoginTime";
	public const string SESSIONS_ADMINRIGHTS_FIELD_NAME = "AdminRights";
	public const string SESSIONS_USER_OID_FIELD_NAME = "UserOid";
	public const string SESSIONS_USER_NAME_FIELD_NAME = "UserName";
	public const string SESSIONS_DB_FILE_NAME_FIELD_NAME = "DbFileName";
	public const string SESSIONS_DB_FILE_SESSION_ID_FIELD_NAME = "DbFileSessionId";
	public const string SESSIONS_SPID_FIELD_NAME = "SPID";

	/// <summary>
	/// The auto-count trigger reads the replica id from this table by matching Name against the
	/// literal 'ReplicaID', which equals PROP_REPLICA_ID_NAME.
	/// </summary>
	public const string DBPROPS_TABLE_NAME = "__Org_DbProps";
	public const string DBPROPS_NAME_FIELD_NAME = "Name";
	public const string DBPROPS_VALUE_FIELD_NAME = "Value";
	public const string PROP_SERVER_VERSION_NAME = "ServerVersion";
	public const string PROP_REPLICA_ID_NAME = "ReplicaID";

	/// <summary>
	/// The bracket pair SQL Server uses to delimit identifiers, so that names with spaces or
	/// reserved words can appear in SQL text.
	/// </summary>
	public const string BO = "[";
	public const string BC = "]";
}
