/*
 * Holds the OrgRead context and turns a two-dimensional array into one key/value pair per column,
 * key from row 0 and value from row -2; cancellation returns the pairs built so far.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System.Collections.Generic;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    internal abstract class OrgBase
    {
        public IOrgRead OrgRead { get; set; }

        protected virtual IEnumerable<KeyValuePair<string, string>> GetKeyValuePairs(object[,] values, CancellationToken token)
        {
            List<KeyValuePair<string, string>> keyValuePairs = new List<KeyValuePair<string, string>>();

            int columnCount = values.GetLength(1);

            for (int i = 0; i < columnCount; i++)
            {
                if (token.IsCancellationRequested)
                {
                    break;
                }

                string columnV = values.GetValue(0, i).ToString();

                // Row -2 must exist, so the first dimension needs a lower bound of -2 or below; a
                // null cell makes ToString throw.
                string outlookType = values.GetValue(-2, i).ToString();

                keyValuePairs.Add(new KeyValuePair<string, string>(columnV, outlookType));
            }

            return keyValuePairs;
        }
    }
}
