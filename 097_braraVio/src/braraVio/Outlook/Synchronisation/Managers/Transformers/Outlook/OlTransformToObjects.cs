/*
 * Converts a row-per-item array into object[] items for the current mapping table, skipping rows
 * whose table or table-name column is null or whose table name differs from the mapping key. When
 * exceptional fields are configured, each kept row is widened with values read from its Outlook
 * item.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook
{
    internal class OlTransformToObjects : OlBase, IOlTransformArray<IEnumerable<object[]>>
    {
        private readonly IInstanceFactory _factory;

        public OlTransformToObjects(IInstanceFactory factory)
        {
            _factory = factory;
        }

        async Task<IEnumerable<object[]>>
            IOlTransformArray<IEnumerable<object[]>>.Process(object[,] values, NameSpace nameSpace, string[] exceptionalOlFields, CancellationToken token)
        {
            List<object[]> olItems = new List<object[]>();

            string storeId = OlReadData.TargetFolder.StoreID;

            // The last three columns are fixed: columnCount-3 must be non-null, columnCount-2
            // holds the entry id and columnCount-1 the table name.
            int rowCount = values.GetLength(0);
            int columnCount = values.GetLength(1);

            object[,] exOlValues = OlReadData.FieldMappingsPair.Value.GetExOlValues(exceptionalOlFields);
            bool hasAny = exOlValues.Any();

            // One slot per exceptional row is added: 10 columns and 2 exceptional fields give
            // 12-slot items; without any, the whole row, trailing columns included, is copied.
            int exLength = columnCount;
            if (hasAny)
            {
                exLength = columnCount + exOlValues.GetLength(0);
            }

            for (int i = 0; i < rowCount; i++)
            {
                // Cancellation returns the items built so far.
                if (token.IsCancellationRequested)
                {
                    break;
                }

                object table = values[i, columnCount - 3];
                object tableName = values[i, columnCount - 1];

                if (object.Equals(table, null) || object.Equals(tableName, null))
                {
                    continue;
                }
                else if (!tableName.Equals(OlReadData.FieldMappingsPair.Key))
                {
                    continue;
                }

                object[] targetOlItem = new object[exLength];

                if (hasAny)
                {
                    // Not null-checked, so a kept row with a null entry id throws; each kept row
                    // awaits its own item lookup in turn.
                    string entryId = values[i, columnCount - 2].ToString();

                    var additionalValues
                        = await GetAdditionalValues(nameSpace, entryId, storeId, _factory, exOlValues);

                    AddItem(olItems, targetOlItem, values, i, additionalValues);
                }
                else
                {
                    AddItem(olItems, targetOlItem, values, i);
                }
            }

            return olItems;
        }
    }
}
