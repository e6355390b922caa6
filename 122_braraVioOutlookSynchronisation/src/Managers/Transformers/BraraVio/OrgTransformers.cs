/*
 * Turns a two-dimensional value array into per-column results: each column is one record, row 0
 * gives its key and row -2 its entry id, so the row dimension must reach index -2. Cancellation
 * stops the column loop and returns what was built so far.
 */
namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    using Contracts.Managers.Transformers.Arrays;
    using braraVio.Interop.DbServer;
    using Shared.Helpers.Extensions.System;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;

    internal abstract class OrgBase
    {
        /// <summary>
        /// Must be set before OrgTransformToObjects runs, because it supplies the table name; as a
        /// public settable property it can be filled by Windsor.
        /// </summary>
        public Contracts.BusinessObjects.Models.Cruds.IOrgRead OrgRead { get; set; }

        #region Methods

        protected virtual IEnumerable<KeyValuePair<string, string>> GetKeyValuePairs(object[,] values, CancellationToken token)
        {
            var pairs   = new List<KeyValuePair<string, string>>();
            var columns = values.GetLength(1);
            
            for (var i = 0; i < columns; i++)
            {
                if (token.IsCancellationRequested)
                {
                    break;
                }
                
                // A null cell at row 0 or row -2 throws NullReferenceException on ToString.
                var key = values.GetValue(0, i).ToString();
                var entryId = values.GetValue(-2, i).ToString();
                pairs.Add(new KeyValuePair<string, string>(key, entryId));
            }
            return pairs;
        }

        #endregion
    }

    internal class OrgTransformToPair : OrgBase, IOrgTransformArray<KeyValuePair<string, string>>
    {
        KeyValuePair<string, string> IOrgTransformArray<KeyValuePair<string, string>>.Process(object[,] values, CancellationToken token)
        {
            // GetKeyValuePairs never returns null, so .Value unwraps the nullable into the whole
            // pair; with no columns, or cancellation before the first column, the result is a pair
            // of nulls.
            var pair = GetKeyValuePairs(values, token)?.FirstOrDefault();
            return pair.Value;
        }
    }

    internal class OrgTransformToObjects : OrgBase, IOrgTransformArray<IEnumerable<object[]>>
    {   
        IEnumerable<object[]> IOrgTransformArray<IEnumerable<object[]>>.Process(object[,] values, CancellationToken token)
        {
            var olItems = new List<object[]>();
            var rowCount = values.GetLength(0);
            var columnCount = values.GetLength(1);

            for (var column = 0; column < columnCount; column++)
            {
                if (token.IsCancellationRequested)
                {
                    break;
                }

                var olItem = new object[rowCount];

                // If the row lower bound is -2, rows run from -2 to rowCount-3 and this loop reads
                // exactly the non-negative rows; for example, rowCount 5 reads rows 0 to 2, then
                // slot 3 gets the entry id and slot 4 the table name.
                for (var row = 0; row < rowCount - 2; row++)
                {
                    var value = values[row, column];
                    // URL documents become their link name, and DateTimes for which CheckIfDefault
                    // is true become null.
                    if (value is Document { IsUrl: true } doc)
                    {
                        olItem[row] = doc.LinkName;
                        continue;
                    }
                    if(value is DateTime dt && dt.CheckIfDefault())
                    {
                        olItem[row] = null;
                        continue;
                    }
                    olItem[row] = value;
                }
                olItem[rowCount - 2] = values[-2, column]; // EntryID object on index -2
                olItem[rowCount - 1] = OrgRead.Table.Name;
                olItems.Add(olItem);
            }
            return olItems;
        }
    }
    
    internal class OrgTransformToStrings : OrgBase, IOrgTransformArray<IEnumerable<string>>
    {
        IEnumerable<string> IOrgTransformArray<IEnumerable<string>>.Process(object[,] values, CancellationToken token)
        {
            var keyValuePairs = GetKeyValuePairs(values, token);
            return keyValuePairs.Select(pair => pair.Key).ToList();
        }
    }
}
