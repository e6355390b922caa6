/*
 * Turns a field-by-column array into one object[] per column, copying the field rows and appending
 * the row -2 value and the current table name as the last two slots. Url documents become their
 * link name, and DateTime values flagged by CheckIfDefault become null.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using System.Collections.Generic;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.BraraVio
{
    internal class OrgTransformToObjects : OrgBase,
        IOrgTransformArray<IEnumerable<object[]>>
    {
        IEnumerable<object[]>
            IOrgTransformArray<IEnumerable<object[]>>.Process(object[,] values, CancellationToken token)
        {
            List<object[]> orgItems = new List<object[]>();

            // Each item has one slot per row of the first dimension; with length 6, slots 0 to 3
            // copy rows 0 to 3, slot 4 takes row -2 and slot 5 the table name.
            int length = values.GetLength(0);
            int columnCount = values.GetLength(1);

            for (int i = 0; i < columnCount; i++)
            {
                if (token.IsCancellationRequested)
                {
                    break;
                }

                object[] targetOrgItem = new object[length];

                for (int j = 0; j < length - 2; j++)
                {
                    object value = values[j, i];

                    if (value is Document doc && doc.IsUrl)
                    {
                        targetOrgItem[j] = doc.LinkName;
                    }
                    else if (value is System.DateTime time)
                    {
                        if (time.CheckIfDefault())
                        {
                            targetOrgItem[j] = null;
                            continue;
                        }

                        targetOrgItem[j] = value;
                    }
                    else
                    {
                        targetOrgItem[j] = value;
                    }
                }

                targetOrgItem[length - 2] = values[-2, i];
                // OrgRead must be set before Process runs, or this dereference throws.
                targetOrgItem[length - 1] = OrgRead.Table.Name;

                orgItems.Add(targetOrgItem);
            }

            return orgItems;
        }
    }
}
