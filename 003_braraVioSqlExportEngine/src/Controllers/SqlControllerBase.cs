/*
 * Builds T-SQL text for controllers that work through an ADODB connection. Identifiers are
 * bracket-quoted and string values have their single quotes doubled. An expression can be wrapped
 * in COALESCE with a literal chosen from a field-type code. A tenant lookup query is assembled
 * from these pieces, and a connection string can have entries removed by key prefix.
 */
using ADODB;
using braraVio.Data.Contracts;
using braraVio.SqlExport.Engine.Model;
using System;
using System.Data;
using System.Linq;

namespace braraVio.SqlExport.Engine.Controllers
{
  public abstract class SqlControllerBase : ControllerBase
  {
    public Connection DataConnection { get; protected set; }

    /// <summary>
    /// Closing brackets are doubled, so "a]b" becomes "[a]]b]"; null gives "[]".
    /// </summary>
    public static string B(string identifier) => "[" + identifier?.Replace("]", "]]") + "]";

    /// <summary>
    /// The caller supplies the surrounding quotes: "O'Neil" becomes O''Neil.
    /// </summary>
    private static string Q(string value) => value?.Replace("'", "''");

    /// <summary>
    /// Drops every entry whose text starts with the prefix, ignoring case, and ends each kept entry
    /// with ';'. For example "Provider=X;Data Source=y" gives "Data Source=y;".
    /// </summary>
    protected static string RemoveFromConnectionString(string connectionString, string partToRemove = "provider")
    => connectionString
      .Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
      .Where(element => !element.StartsWith(partToRemove, StringComparison.OrdinalIgnoreCase)).ToList()
      .Aggregate("", (current, part) => current + part + ";");

    protected string CoalesceToEmpty(string sInput, int valueType) => CoalesceToDefault(sInput, GetEmpty(valueType));

    /// <summary>
    /// With "0" the result is "COALESCE([T].[c], 0)"; a null or empty default returns the input
    /// unchanged.
    /// </summary>
    public static string CoalesceToDefault(string input, string defaultValue) => !string.IsNullOrEmpty(defaultValue) ? "COALESCE(" + input + ", " + defaultValue + ")" : input;

    public static string F(string sTable, string sColumn) => SqlControllerBase.B(sTable) + "." + SqlControllerBase.B(sColumn);

    /// <summary>
    /// Maps each supported type code to a literal, where "NULL" still produces a COALESCE wrapper.
    /// Any other code throws OperationCanceledException.
    /// </summary>
    private string GetEmpty(int valueType)
    {
      switch (valueType)
      {
        case 8:
          return "''";
        case 3:
        case 11:
          return "0";
        case 5:
          return "0.0";
        case 7:
          return "convert([datetime],'18991230',(0))";
        case 13:
          return "NULL";
        default:
          throw new OperationCanceledException($"Ungültiger OrgDbServer-Feldtyp: {valueType}");
      }
    }

    /// <summary>
    /// Cross-joins the tenant index with the table, filtering on table oid and tenant oid. A row
    /// matches when its tenant bits share one with the mask; with mask 4, rows whose __Org_Tenants
    /// has bit 4 set match.
    /// </summary>
    public static string ImportTenantFromTableFieldToLinkedTableTenantsStorageQuery(TableInformation tableInfo, int cookie, string tenantOid, int tenantMask)
		{
      return "SELECT " + F("__Org_TenantIndex", "Cookie") + ", " + SqlControllerBase.F(tableInfo.Name, "__Org_RecordNo") + Environment.NewLine +
             "FROM " + SqlControllerBase.B("__Org_TenantIndex") + ", " + SqlControllerBase.B(tableInfo.Name) + Environment.NewLine +
             "WHERE " + SqlControllerBase.F("__Org_TenantIndex", "TableOid") + " = '" + Q(Convert.ToString(tableInfo.Oid)) + "'" + Environment.NewLine +
             "AND " + SqlControllerBase.F("__Org_TenantIndex", "TenantOid") + " = '" + Q(tenantOid) + "'" + Environment.NewLine +
             $"AND ({SqlControllerBase.F(tableInfo.Name, "__Org_Tenants")} & {tenantMask}) <> 0{Environment.NewLine}";
		}


    protected SqlControllerBase(ExportOptionsInternal options) : base(options) { }
  }
}
