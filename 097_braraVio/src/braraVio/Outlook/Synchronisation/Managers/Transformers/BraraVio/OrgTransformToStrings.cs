/*
 * Reduces the base class's column pairs to their keys, the row 0 text of each column, materialised
 * into a list so the result is computed once.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    internal class OrgTransformToStrings : OrgBase,
        IOrgTransformArray<IEnumerable<string>>
    {
        IEnumerable<string>
            IOrgTransformArray<IEnumerable<string>>.Process(object[,] values, CancellationToken token)
        {
            return GetKeyValuePairs(values, token).Select(pair => pair.Key).ToList();
        }
    }
}
