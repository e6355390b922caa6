/*
 * Exposes the base class's column pair list unchanged as the enumerable result, one key/value pair
 * per column of the input array, cut short if the token is cancelled.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using System.Collections.Generic;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    internal class OrgTransformToIEnumerableKV : OrgBase,
        IOrgTransformArray<IEnumerable<KeyValuePair<string, string>>>
    {
        IEnumerable<KeyValuePair<string, string>>
            IOrgTransformArray<IEnumerable<KeyValuePair<string, string>>>.Process(object[,] values, CancellationToken token)
        {
            return GetKeyValuePairs(values, token);
        }
    }
}
