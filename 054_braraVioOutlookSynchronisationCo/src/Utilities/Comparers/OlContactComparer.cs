using System;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;

/// <summary>
///     Comparer for comparing Outlook contacts.
/// </summary>
internal class OlContactComparer : BaseObjectArrayComparer, IOlContactComparer
{
    /// <summary>
    ///     Determines whether an Outlook contact is equal to a record.
    /// </summary>
    /// <param name="olItem">The Outlook contact.</param>
    /// <param name="record">The record.</param>
    /// <returns><c>true</c> if the Outlook contact is equal to the record; otherwise, <c>false</c>.</returns>
    public override bool Equals(object[] olItem, object[] record)
    {
        if (olItem == null || record == null)
            throw new ArgumentNullException("olItem",
                string.Format(ResourcesDecoder.NullArrays, "olItem", nameof(record)));

        // The last four elements are excluded, and the record must be at least olItem.Length - 4
        // long.
        for (var i = 0; i < olItem.Length - 4; i++)
        {
            var currentItemElement = olItem[i];
            var currentRecordElement = record[i];

            if (currentItemElement is DateTime)
            {
                var dt = (DateTime)currentItemElement;

                if (currentRecordElement is DateTime)
                {
                    var ot = (DateTime)currentRecordElement;
                    if (dt.CheckIfDefault() && ot.CheckIfDefault())
                        continue;
                    // Only the calendar day is compared, so 10:00 and 15:00 on the same day count
                    // as equal.
                    if (dt.Date != ot.Date)
                        return false;
                    continue;
                }
            }

            // An empty string and null count as matching. Any other difference means not equal.
            if (!IsNullOrEmptyEquivalent(currentRecordElement) || !IsNullOrEmptyEquivalent(currentItemElement))
                if (!Equals(currentItemElement, currentRecordElement))
                    return false;
        }

        return true;
    }
}
