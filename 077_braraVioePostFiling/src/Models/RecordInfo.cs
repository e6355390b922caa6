/*
 * Holds one record's Oid, parent Oid, table name, display group and optional fileable item. The
 * Table constructor copies Oid and name from the table, assigns the default group and evaluates
 * the label and record-type expressions into ItemExpression and ItemName.
 */
using System.Diagnostics;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models.Serialization;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Models
{
  [DebuggerDisplay("DisplayName = {DisplayName}")]
  public sealed class RecordInfo
  {
    public string ItemName { get; set; }
    public string ItemExpression { get; set; }

    public string RecordOid { get; set; }
    public string ParentRecordOid { get; set; }

    public string TableName { get; set; }
    public bool IsHidden { get; set; }
    public GroupInfo Group { get; set; }

    public IFileable Fileable { get; set; }

    public bool HasFileable => Fileable != null;

    /// <summary>
    /// Shared instance with every property unset, so HasFileable is false.
    /// </summary>
    public static RecordInfo Empty = new RecordInfo();

    internal RecordInfo()
    { }

    internal RecordInfo(Table table)
    {
      RecordOid = table.RecordOid;
      TableName = table.Name;
      Group = GroupInfo.Default;

      using (var pool = new ComReleasePool())
      {
        ItemExpression = pool.Infuse(table.GetRecordLabelPrq()).Evaluate() as string;
        ItemName = pool.Infuse(table.GetRecordTypePrq("Datensatz")).Evaluate() as string;
      }
    }
  }
}
