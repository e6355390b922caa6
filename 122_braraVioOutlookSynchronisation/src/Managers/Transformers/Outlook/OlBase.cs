namespace braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook
{
    /// <summary>
    /// Provides a better performing version of the set of methods and properties that
    /// are available for this class, as well as those that are inherited from the class.
    /// </summary>
    internal abstract class OlBase
    {
        /// <summary>
        /// The wrapped <see cref="Contracts.BusinessObjects.Models.Cruds.IOlRead"/> interface that by binding the following
        /// properties:
        /// <see cref="System.Type"/>,
        /// <see cref="string"/>,
        /// <see cref="Microsoft.Office.Interop.Outlook.OlDefaultFolders"/>,
        /// <see cref="Microsoft.Office.Interop.Outlook.OlUserProperties"/>,
        /// and <see cref="System.Collections.Generic.KeyValuePair{TKey, TValue}"/> as an extensive <see cref="System.Type"/>
        /// of <see cref="Microsoft.Office.Interop.Outlook.OlDefaultFolders"/> and/or <see cref="Microsoft.Office.Interop.Outlook.OlUserProperties"/>
        /// it handles user defined properties and user selected folders.
        /// The model will be used to download, upload then.
        /// </summary>
        public Contracts.BusinessObjects.Models.Cruds.IOlRead OlReadData { get; set; }

        /// <summary>
        /// Returns an object array, containing the different kind of values for a body of an appointment.
        /// </summary>
        /// <param name="namespace">An instance of type <see cref="Microsoft.Office.Interop.Outlook.NameSpace"/>, which is simply a 
        /// variable that can refer to the central repository of all folders in Outlook.</param>
        /// <param name="entryId">A MAPI entry identifier on an existing Outlook item.</param>
        /// <param name="storeId">A MAPI object identifier on an existing Outlook item.</param>
        /// <param name="exOlValues">The values of the items in Outlook folder.</param>
        /// <param name="column">The inner number of values.</param>
        /// <returns>OlItems as <see cref="object[,]"/> in an <see cref="System.Collections.Generic.IEnumerable{T}"/>.</returns>
        protected virtual async System.Threading.Tasks.Task<object[,]> GetAdditionalValues
            (
                Microsoft.Office.Interop.Outlook.NameSpace @namespace,
                string entryId,
                string storeId,
                object[,] exOlValues,
                int column
            )
        {
            // The whole body runs on a pool thread, including the COM calls on the Outlook item.
            return await System.Threading.Tasks.Task.Run(() =>
            {
                string[,] fieldMappings = OlReadData.FieldMappingsPair.Value;
                // Each row of exOlValues is laid out as column 0 for the target index, column 1
                // for the field name, and column 2, for participants, for the maximum length.
                int rowCount = exOlValues.GetLength(0);
                object[,] additional = new object[rowCount, 2];
                // The item is fetched once and reused for every row.
                object item = @namespace.GetItemFromID(entryId, storeId);
                for (int i = 0; i < rowCount; i++)
                {
                    // The row index is copied to column 0 so AddItem can match the row by
                    // position; column 1 receives the value.
                    var fieldName = exOlValues[i, 1];
                    additional[i, 0] = exOlValues[i, 0];
                    switch (item)
                    {
                        case Microsoft.Office.Interop.Outlook.AppointmentItem appointment:
                            if (Equals(fieldName, Shared.Constants.Outlook.OlPropertyName.Participant))
                            {
                                string allParticipants = Shared.Helpers.Extensions.System.SysString.GetParticipants(appointment.RequiredAttendees, appointment.Organizer);
                                // The cast requires column 2 to hold a boxed int. For example,
                                // with a limit of 10 a 25-character participant list is cut to its
                                // first 10 characters.
                                int limit = (int)exOlValues[i, 2];
                                if (limit < allParticipants.Length)
                                {
                                    allParticipants = allParticipants.Substring(0, limit);
                                }
                                additional[i, 1] = allParticipants;
                            }
                            else if (Equals(fieldName, Shared.Constants.Outlook.OlPropertyName.Body))
                            {
                                // The null-conditional keeps a missing body as null rather than
                                // throwing.
                                additional[i, 1] = appointment.Body?.Trim();
                            }
                            else
                            {
                                additional[i, 1] = Shared.Helpers.Extensions.Outlook.OlAppointment.GetValue(appointment, fieldName.ToString());
                            }
                            break;
                        case Microsoft.Office.Interop.Outlook.ContactItem contact:
                            if (Equals(fieldName, Shared.Constants.Outlook.OlPropertyName.Body))
                            {
                                additional[i, 1] = contact.Body?.Trim();
                            }
                            else if (Equals(fieldName, Shared.Constants.Outlook.OlPropertyName.Email1Address))
                            {
                                // Email1Address is resolved to an SMTP address instead of being
                                // copied raw.
                                additional[i, 1] = Shared.Helpers.Extensions.System.SysString.ToSmtpAddress(contact.Email1Address, contact.Application);
                            }
                            else
                            {
                                additional[i, 1] = Shared.Helpers.Extensions.Outlook.OlContact.GetValue(contact, fieldName.ToString());
                            }
                            break;
                        case Microsoft.Office.Interop.Outlook.TaskItem task:
                            // Task items take the body for every field, whatever the field name.
                            additional[i, 1] = task.Body;
                            break;
                        default:
                            // A null item would throw NullReferenceException here instead of
                            // NotImplementedException.
                            string exMessage = string.Format(Shared.Constants.Syncing.SyncingInfoDe.NotImplemented, item.GetType().FullName);
                            throw new System.NotImplementedException(exMessage);
                    }
                }
                return additional;
            });
        }

        /// <summary>
        /// Adds a outlook item (a contact or an appointment),
        /// array of outlook item by validating its' corresponding field naming direction in braraVio.
        /// </summary>
        /// <param name="olItems">A list of <see cref="object[]"/> where the <paramref name="targetOlItem"/> array to be added.</param>
        /// <param name="targetOlItem">An <see cref="object[]"/> containing an outlook item to be added.</param>
        /// <param name="array">The input array of outlook items of type <see cref="object[,]"/>.</param>
        /// <param name="currentRowIndex">The current index of all outlook items.</param>
        protected virtual void AddItem
            (
                System.Collections.Generic.List<object[]> olItems,
                object[] targetOlItem,
                object[,] array,
                int currentRowIndex
            )
        {
            // The columns are copied one to one in order, so array must have at least
            // targetOlItem.Length columns.
            for (int length = targetOlItem.Length, cols = 0, i = 0; i < length; i++)
            {
                targetOlItem[i] = array[currentRowIndex, cols];
                cols++;
            }

            olItems.Add(targetOlItem);
        }

        /// <summary>
        /// Corrects the braraVio unix date time value (belongs only to appointment)
        /// and adds a outlook item (a contact or an appointment),
        /// array of outlook item by validating its' corresponding field naming direction in braraVio.
        /// </summary>
        /// <param name="olItems">A list of <see cref="object[]"/> where the <paramref name="targetOlItem"/> array to be added.</param>
        /// <param name="targetOlItem">An <see cref="object[]"/> containing an outlook item to be added.</param>
        /// <param name="array">The input array of outlook items of type <see cref="object[,]"/>.</param>
        /// <param name="currentRowIndex">The current index of all outlook items.</param>
        /// <param name="additionalValues">The input and specific array of outlook item with custom values of type <see cref="object[,]"/>.</param>
        protected virtual void AddItem
            (
                System.Collections.Generic.List<object[]> olItems,
                object[] targetOlItem,
                object[,] array,
                int currentRowIndex,
                object[,] additionalValues
            )
        {
            // Positions supplied by additionalValues do not advance cols, so the source columns
            // fill only the remaining slots in order. For example, with length 4 and an override
            // at position 1, slots 0, 2 and 3 take columns 0, 1 and 2.
            for (int length = targetOlItem.Length, cols = 0, i = 0; i < length; i++)
            {
                // -1 means no additional value was supplied for position i.
                int ndx = Shared.Helpers.Extensions.System.SysArray.Find(additionalValues, i, 0, 0);
                if (ndx == -1)
                {
                    object valueAtCurrentPosition = array[currentRowIndex, cols];
                    // A DateTime that CheckIfDefault flags as a default date is stored as null, so
                    // placeholder dates are not synced as real values.
                    bool isDefaultOl = valueAtCurrentPosition switch
                    {
                        System.DateTime date => Shared.Helpers.Extensions.System.SysDateTime.CheckIfDefault(date),
                        _ => false,
                    };

                    if (isDefaultOl)
                    {
                        targetOlItem[i] = null;
                    }
                    else
                    {
                        targetOlItem[i] = array[currentRowIndex, cols];
                    }
                    cols++;
                }
                else
                {
                    targetOlItem[i] = additionalValues[ndx, 1];
                }
            }

            olItems.Add(targetOlItem);
        }
    }
}
