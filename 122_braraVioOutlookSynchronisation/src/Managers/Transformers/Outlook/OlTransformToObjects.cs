/*
 * Turns rows of a value array into Outlook target arrays, one per row, optionally keeping only
 * rows whose table matches the current field mapping and appending extra values fetched by entry
 * id. It reads the entry id and table name from the last two columns, the layout
 * OrgTransformToObjects writes. Rows are handled one at a time, and each fetch is awaited before
 * the next row starts.
 */
namespace braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook
{
    using Contracts.Managers.Transformers.Arrays;
    using Microsoft.Office.Interop.Outlook;
    using Shared.Helpers.Extensions.System;
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    internal class OlTransformToObjects : OlBase, IOlTransformArray<IEnumerable<object[]>>
    {
        async Task<IEnumerable<object[]>> IOlTransformArray<IEnumerable<object[]>>.Process(object[,] values, NameSpace nameSpace, bool isContactCheck, string[] exceptionalOlFields, CancellationToken token)
        {
            var olItems = new List<object[]>();
            var storeId = OlReadData.TargetFolder.StoreID;
            var column = 0;

            var rowCount    = values.GetLength(0);
            var columnCount = values.GetLength(1);

            var exOlValues     = OlReadData.FieldMappingsPair.Value.GetExOlValues(exceptionalOlFields);
            var hasAny         = exOlValues.Any();
            var length          = columnCount;
            // For example, 10 columns plus 3 exceptional values give target arrays with 13 slots.
            if (hasAny) length += exOlValues.GetLength(0);
            var isContactPerson = Equals(OlReadData.FieldMappingsPair.Key, "Ansprechpartner");

            for (var row = 0; row < rowCount; ++row)
            {
                if (token.IsCancellationRequested)
                {
                    // Cancellation returns the items collected so far instead of throwing.
                    break;
                }

                if (isContactCheck)
                {
                    var orgTable       = values[row, columnCount - 1];
                    // A mapping keyed "Ansprechpartner" keeps only rows from that table, and any
                    // other mapping keeps only "Adressen" rows; rows with other or non-string
                    // table values are skipped.
                    var isContactTable = (isContactPerson && Equals(orgTable, "Ansprechpartner")) || (!isContactPerson && Equals(orgTable, "Adressen"));
                    if (!isContactTable)
                    {
                        continue;
                    }
                }

                var targetOlItem = new object[length];

                if (hasAny)
                {
                    var entryId          = values[row, columnCount - 2].ToString();
                    var additionalValues = await GetAdditionalValues(nameSpace, entryId, storeId, exOlValues, column);
                    AddItem(olItems, targetOlItem, values, row, additionalValues);
                }
  
                else
                {
                    AddItem(olItems, targetOlItem, values, row);
                }
            }
            return olItems;
        }
    }   
}
