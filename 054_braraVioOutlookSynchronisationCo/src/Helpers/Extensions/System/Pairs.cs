/*
 * Writes log text for a field mapping: each method appends a fixed label, then hands the mapping's
 * two-dimensional array to AppendValues with its own arguments.
 */
using System.Collections.Generic;
using System.Text;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class Pairs
    {
        #region Methods

        public static void PrepareTableFieldsLog(this KeyValuePair<string, string[,]> fieldMappingPair, StringBuilder sb)
        {
            sb.Append("Table: ");
            sb.Append(fieldMappingPair.Key);
            sb.Append(" | Fields: ");
            var value = fieldMappingPair.Value;
            value.AppendValues(sb, 2, 0);
        }

        /// <summary>
        /// The pair's key is not written here; the caller's item name takes its place.
        /// </summary>
        public static void PrepareOlItemPropsLog(this KeyValuePair<string, string[,]> fieldMappingPair, StringBuilder sb, string olItemName)
        {
            sb.Append("Outlook item: ");
            sb.Append(olItemName);
            sb.Append(" | Properties: ");
            var value = fieldMappingPair.Value;
            value.AppendValues(sb, 0, 0);
        }
        #endregion
    }
}
