/*
 * Holds one record's identity, display strings, group and optional fileable link. Init fills most
 * of these from an open table and two parser requests, while ParentRecordOid, IsHidden and
 * Fileable are left for callers to set. HasFileable is worked out on each read from whether
 * Fileable is null.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using Serialization = braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.BraraVio
{
    /// <inheritdoc />
    internal sealed class RecordInfo : IRecordInfo<Serialization.GroupInfo>
    {
        /// <inheritdoc />
        public string ItemName { get; set; }

        /// <inheritdoc />
        public string ItemExpression { get; set; }

        /// <inheritdoc />
        public string RecordOid { get; set; }

        /// <inheritdoc />
        public string ParentRecordOid { get; set; }

        /// <inheritdoc />
        public string TableName { get; set; }

        /// <inheritdoc />
        public bool IsHidden { get; set; }

        /// <inheritdoc />
        public Serialization.GroupInfo Group { get; set; }

        /// <inheritdoc />
        public IFileable Fileable { get; set; }

        /// <inheritdoc />
        public bool HasFileable => Fileable != null;

        /// <inheritdoc />
        public void Init(Table table, ParserRequest recordLabelPrq, ParserRequest recordTypePrq)
        {
            RecordOid = table.RecordOid;
            TableName = table.Name;
            // Assigns the shared static default group, so every record set up here refers to the
            // same GroupInfo instance, and changing its fields, such as IsExpanded, affects all of
            // them.
            Group = Serialization.GroupInfo.Default;
            // The as cast gives null when the evaluated result is not a string, so ItemExpression
            // and ItemName can be null after Init.
            ItemExpression = recordLabelPrq.Evaluate() as string;
            ItemName = recordTypePrq.Evaluate() as string;
        }
    }
}
