/*
 * Builds object[] items from Outlook data: GetAdditionalValues opens one item by entry and store
 * id and reads each field listed in a mapping table, and the AddItem overloads copy a source row
 * into a target array, one of them splicing those read values into their slots, before adding it
 * to the result list.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook
{
    internal abstract partial class OlBase
    {

        /// <summary>
        /// Rows of exOlValues carry a target slot in column 0, a field name in column 1 and, for
        /// RequiredAttendees, a length limit in column 2; the result pairs each slot with its read
        /// value in a rows×2 array.
        /// </summary>
        protected virtual async Task<object[,]> GetAdditionalValues(NameSpace @namespace, string entryId, string storeId, IInstanceFactory factory, object[,] exOlValues)
        {
            return await Task.Run(async () =>
            {
                // Read outside the try so the catch can name the mapping key.
                System.Collections.Generic.KeyValuePair<string, string[,]> outlookContactPairs = OlReadData.FieldMappingsPair;

                try
                {
                    int length = exOlValues.GetLength(0);
                    object[,] extendedValues = new object[length, 2];

                    // Fetched once and reused for every field; its runtime type picks the switch
                    // branch.
                    object entry = @namespace.GetItemFromID(entryId, storeId);

                    int rowIndex;
                    for (rowIndex = 0; rowIndex < length; rowIndex++)
                    {
                        object objexOlValue = exOlValues[rowIndex, 1];

                        extendedValues[rowIndex, 0] = exOlValues[rowIndex, 0];

                        switch (entry)
                        {
                            case AppointmentItem sourceOlAppointment:
                                {
                                    if (objexOlValue.Equals("RequiredAttendees"))
                                    {
                                        string participants = sourceOlAppointment.RequiredAttendees.GetParticipants(sourceOlAppointment.Organizer);

                                        // Needs a boxed int; a limit of 50 on an 80-character
                                        // participant string keeps the first 50 characters.
                                        int pLimit = (int)exOlValues[rowIndex, 2];
                                        if (pLimit < participants.Length)
                                        {
                                            participants = participants.Substring(0, pLimit);
                                        }

                                        extendedValues[rowIndex, 1] = participants;
                                    }
                                    else if (objexOlValue.Equals("Body"))
                                    {
                                        extendedValues[rowIndex, 1] = sourceOlAppointment.Body?.Trim();
                                    }
                                    else
                                    {
                                        extendedValues[rowIndex, 1] = sourceOlAppointment.GetValue(objexOlValue.ToString());
                                    }

                                    break;
                                }
                            case ContactItem sourceOlContact:
                                {
                                    if (objexOlValue.Equals("Body"))
                                    {
                                        extendedValues[rowIndex, 1] = sourceOlContact.Body?.Trim();
                                    }
                                    else if (objexOlValue.Equals("Email1Address"))
                                    {
                                        // Awaited inside the loop, converting through
                                        // ToSmtpAddressAsync with the item's Application and the
                                        // injected factory.
                                        extendedValues[rowIndex, 1] = await sourceOlContact.Email1Address.ToSmtpAddressAsync(sourceOlContact.Application, factory);
                                    }
                                    else
                                    {
                                        extendedValues[rowIndex, 1] = sourceOlContact.GetValue(objexOlValue.ToString());
                                    }
                                    break;
                                }
                            case TaskItem sourceOlTask:
                                {
                                    // The field name is ignored here: every row gets the untrimmed
                                    // task body.
                                    extendedValues[rowIndex, 1] = sourceOlTask.Body;
                                    break;
                                }
                            default:
                                // A null entry also reaches here, and its GetType() call raises
                                // the NullReferenceException caught below.
                                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, entry.GetType().FullName));
                        }
                    }

                    return extendedValues;
                }
                catch(NullReferenceException ex)
                {
                    // Any NullReferenceException in the try, such as one from a null field name,
                    // becomes a general Exception naming the mapping key, with the original kept
                    // as inner exception.
                    throw new System.Exception("Tabelle(n) mit fehlerhafter Konfiguration: " + outlookContactPairs.Key + ".", ex);
                }
            });
        }

        /// <summary>
        /// Copies the first targetOlItem.Length cells of the row in order, so the row needs at
        /// least that many columns.
        /// </summary>
        protected virtual void AddItem(List<object[]> olItems, object[] targetOlItem, object[,] array, int currentRowIndex)
        {
            int length = targetOlItem.Length;

            int j = 0;
            for (int i = 0; i < length; i++)
            {
                targetOlItem[i] = array[currentRowIndex, j];
                j++;
            }

            olItems.Add(targetOlItem);
        }

        protected virtual void AddItem(List<object[]> olItems, object[] targetOlItem, object[,] array, int currentRowIndex, object[,] additionalValues)
        {
            int length = targetOlItem.Length;

            // j tracks the next unused source column and moves only when a source cell is
            // consumed: with 3 source columns and extras for slots 1 and 3 in a 5-slot item, slots
            // fill as col0, extra, col1, extra, col2.
            int j = 0;
            for (int i = 0; i < length; i++)
            {
                // -1 means slot i has no read value; otherwise index is the extra row whose column
                // 1 is used.
                int index = additionalValues.Find(i);
                if (index == -1)
                {
                    object value = array[currentRowIndex, j];

                    if (value is System.DateTime time)
                    {
                        if (time.CheckIfDefault())
                        {
                            targetOlItem[i] = null;
                            // j still advances so a nulled default date does not shift later
                            // columns.
                            j++;
                            continue;
                        }
                    }

                    targetOlItem[i] = array[currentRowIndex, j];
                    j++;
                }
                else
                {
                    targetOlItem[i] = additionalValues[index, 1];
                }
            }

            olItems.Add(targetOlItem);
        }
    }
}
