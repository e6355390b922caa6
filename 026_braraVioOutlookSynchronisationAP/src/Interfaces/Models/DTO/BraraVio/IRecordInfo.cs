/*
 * One CRM record found by a search: its names, its own and its parent's OIDs, its table, a hidden
 * flag and a group of type Tgi, filled by Init from a Table and two parser requests.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio
{
    /// <summary>
    /// A CRM record found by a search, with its label and group.
    /// </summary>
    public interface IRecordInfo<Tgi>
        where Tgi : class
    {
        string ItemName { get; set; }
        string ItemExpression { get; set; }
        string RecordOid { get; set; }
        string ParentRecordOid { get; set; }
        string TableName { get; set; }
        bool IsHidden { get; set; }
        Tgi Group { get; set; }
        IFileable Fileable { get; set; }
        /// <summary>
        /// Read-only check that goes with the settable Fileable.
        /// </summary>
        bool HasFileable { get; }
        void Init(Table table, ParserRequest recordLabelPrq, ParserRequest recordTypePrq);
    }
}
