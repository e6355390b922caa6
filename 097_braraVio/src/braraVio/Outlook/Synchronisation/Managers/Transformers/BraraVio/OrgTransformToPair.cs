/*
 * Returns only the first column's pair; all pairs are still built, and an array with no columns or
 * an early cancellation yields a default pair whose key and value are null.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    internal class OrgTransformToPair : OrgBase,
        IOrgTransformArray<KeyValuePair<string, string>>
    {
        KeyValuePair<string, string>
            IOrgTransformArray<KeyValuePair<string, string>>.Process(object[,] values, CancellationToken token)
        {
            return GetKeyValuePairs(values, token).FirstOrDefault();
        }
    }
}
