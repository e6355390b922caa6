/*
 * Compares an Outlook appointment's values with a record's, position by position, leaving out the
 * last four positions of the Outlook item. Strings on the Outlook side are cut at "||", and null
 * matches an empty string. Positions listed in the field mappings as a duplicated "Subject" row
 * marked as a search are skipped. Arguments must be set before Equals runs, because GetIndices
 * reads its "fieldMappings" entry.
 */
using System;
using System.Linq;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;

/// <summary>
///     Comparer for comparing Outlook appointments.
/// </summary>
internal class OlAppointmentComparer : BaseObjectArrayComparer, IOlAppointmentComparer
{
    /// <summary>
    ///     Determines whether an Outlook appointment is equal to a record.
    /// </summary>
    /// <param name="olItem">The Outlook appointment.</param>
    /// <param name="record">The record.</param>
    /// <returns><c>true</c> if the Outlook appointment is equal to the record; otherwise, <c>false</c>.</returns>
    public override bool Equals(object[] olItem, object[] record)
    {
        if (olItem == null || record == null)
            throw new ArgumentNullException("olItem",
                string.Format(ResourcesDecoder.NullArrays, "olItem", nameof(record)));

        var indices = GetIndices();

        for (var i = 0; i < olItem.Length - 4; i++)
        {
            (int idx, bool IsSearch) = indices.FirstOrDefault(d => d.Indices == i);

            // With no listed entry, FirstOrDefault yields (0, false), so the position is compared;
            // only a listed search position is skipped.
            if (!IsSearch || idx != i)
            {
                var currentItemElement = olItem[i];
                if (currentItemElement is string str)
                {
                    // For example, "Meeting || 42" is compared as "Meeting".
                    var index = str.IndexOf("||", StringComparison.Ordinal);
                    if (index >= 0) currentItemElement = str.Substring(0, index).Trim();
                }


                var currentRecordElement = record[i];

                if (currentItemElement is DateTime)
                {
                    var dt = (DateTime)currentItemElement;

                    // A DateTime paired with a non-DateTime record value falls through to the
                    // general comparison below.
                    if (currentRecordElement is DateTime)
                    {
                        DateTime ot = (DateTime)currentRecordElement;
                        if (dt.CheckIfDefault() && ot.CheckIfDefault())
                            continue;
                        if (dt != ot)
                            return false;
                    }
                }

                // The comparison is skipped only when both values are null or empty; for example,
                // null against "" passes.
                if (!IsNullOrEmptyEquivalent(currentRecordElement) || !IsNullOrEmptyEquivalent(currentItemElement))
                    if (!Equals(currentItemElement, currentRecordElement))
                        return false;
            }
        }


        return true;
    }

    private System.Collections.Generic.List<(int Indices, bool IsSearch)> GetIndices()
    {
        // A missing key or a value that is not a string array gives an empty list, so every
        // position is compared.
        Arguments.TryGetValue("fieldMappings", out object fieldMappings);

        if (fieldMappings is string[,] array)
            return array.FindDuplicateIndices("Subject");

        return new();
    }
}
