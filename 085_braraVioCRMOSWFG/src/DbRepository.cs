/*
 * Copies a template process and its activities from OSWFG_Vorgaenge and OSWFG_Aktivitaeten into
 * the Vorgaenge and Aktivitaeten tables of one Database. CreateWorkflow finds the template row by
 * ID and reads it into a Process and a list of Activity objects. Inside one transaction it then
 * inserts the new process and one activity row per template activity, shifting dates so they fall
 * relative to the current time. Each lookup by ID switches the template table's active index to
 * "ID" and, on the normal path, puts the previous index back. GetWorkflowResponsibility and
 * GetUsers supply the responsible-user choice a caller passes into CreateWorkflow.
 */
using braraVio.CRM.Model;
using braraVio.Interop.DbServer;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using User = braraVio.CRM.Model.User;

namespace braraVio.CRM.OSWFG
{
    public class DbRepository
    {
        /// <summary>
        /// Each member's ordinal is the first index of that field in the array returned by
        /// GetValues. The members must stay in the same order as the requests built in FieldArray.
        /// Inserting a member in the middle shifts every later index, and ReadActivities would then
        /// cast the wrong cells.
        /// </summary>
        private enum FieldPosition
        {
            Subject,
            Date,
            DateUntil,
            Type,
            Entry,
            Priority,
            Duration,
            Reference,
            ReferenceDate,
            Responsible,
            Completed,
            Sender,
            SenderTechnical,
            Recipient,
            RecipientTechnical,
            Memo,
            PreAlarm,
            Document
        }

        private Database _database;
        /// <summary>
        /// Source (template) and target tables are resolved once by name in the constructor and
        /// shared by every method. Their current record and active index are state that later calls
        /// depend on.
        /// </summary>
        private Table _processSourceTable;
        private Table _activitiesSourceTable;
        private Table _processTable;
        private Table _activitiesTable;

        /// <summary>
        /// Rejects a null database, then looks up the four tables by name. Every later method
        /// assumes these lookups succeeded.
        /// </summary>
        public DbRepository(Database database)
        {
            try
            {
                if (database == null)
                {
                    throw new ArgumentNullException("database", "database is null");
                }

                _database = database;
                _processSourceTable = _database.Tables["OSWFG_Vorgaenge"];
                _activitiesSourceTable = _database.Tables["OSWFG_Aktivitaeten"];
                _processTable = _database.Tables["Vorgaenge"];
                _activitiesTable = _database.Tables["Aktivitaeten"];
            }
            catch { throw; }
        }

        public void CreateProcess(string subject)
        {
            try
            {
                // Starting from the default record and then inserting leaves the new row current.
                // CreateWorkflow relies on that to fill in further fields and write them.
                _processTable.Record = _processTable.get_DefaultRecord();
                _processTable.Fields["Betreff"].Value = subject;
                _processTable.Insert();
            }
            catch { throw; }
        }

        /// <summary>
        /// Derives defaultUser from the template before delegating. It stays true when the ID is
        /// not found or voreinstellungaenderbar is false; otherwise it is true only when
        /// benutzerabhaengig is 0. Example: voreinstellungaenderbar true and benutzerabhaengig 1
        /// give false, so each new activity takes the passed user's name instead of the template's.
        /// </summary>
        public void CreateWorkflow(string processSourceTableId, User responsible)
        {
            bool defaultUser = true;
            // Saves the current index so the caller's navigation order can be restored after the
            // ID search.
            Index sourceActiveIndex = _processSourceTable.Indexes.ActiveIndex;
            _processSourceTable.Indexes.SetActiveIndex("ID", OrgDbNavEnum.dbWrongRecordAction);

            if (_processSourceTable.Find(processSourceTableId, OrgDbNavEnum.dbWrongRecordAction))
            {
                if ((bool)_processSourceTable.Fields["voreinstellungaenderbar"].Value)
                {
                    defaultUser = (int)_processSourceTable.Fields["benutzerabhaengig"].Value == 0;
                }
            }

            // The overload below repeats the ID search on its own, so the index is restored here
            // only after it returns normally.
            CreateWorkflow(processSourceTableId, responsible, defaultUser);
            _processSourceTable.Indexes.SetActiveIndex(sourceActiveIndex, OrgDbNavEnum.dbWrongRecordAction);
        }

        public void CreateWorkflow(string processSourceTableId, User responsible, bool defaultUser)
        {
            // Access is taken before the try so the catch can call Rollback on it.
            Access access = _database.get_Access();

            try
            {
                Index sourceActiveIndex = _processSourceTable.Indexes.ActiveIndex;
                _processSourceTable.Indexes.SetActiveIndex("ID", OrgDbNavEnum.dbWrongRecordAction);
                // If the ID is missing, the index is restored and no template field is read.
                if (!_processSourceTable.Find(processSourceTableId, OrgDbNavEnum.dbWrongRecordAction))
                {
                    _processSourceTable.Indexes.SetActiveIndex(sourceActiveIndex, OrgDbNavEnum.dbWrongRecordAction);
                    throw new ArgumentException("template process not found", "processSourceTableId");
                }

                // Both reads depend on the template record found above being current. They run
                // before the transaction starts, so the transaction holds only the inserts.
                var process = GetProcess();
                var activities = GetWorkflowActivities();

                // From here to Commit all writes belong to one transaction. Any exception reaches
                // the catch, which calls Rollback and rethrows the original exception.
                access.BeginTransaction();
                CreateProcess(process.Subject);

                // A null responsible keeps the template's Verantwortlich on the new process;
                // otherwise the chosen user's Name is stored.
                if (responsible == null)
                {
                    _processTable.Fields["Verantwortlich"].Value = _processSourceTable.Fields["Verantwortlich"].Value;
                }
                else
                {
                    _processTable.Fields["Verantwortlich"].Value = responsible.Name;
                }

                _processTable.Fields["Kurzbeschreibung"].Value = _processSourceTable.Fields["Kurzbeschreibung"].Value;
                // Write stores the two fields on the record that CreateProcess just inserted,
                // which is still the current one.
                _processTable.Write();
                WriteWorkflowActivities(activities, responsible, defaultUser);

                access.Commit();
                _activitiesTable.GoTop();
                _processSourceTable.Indexes.SetActiveIndex(sourceActiveIndex, OrgDbNavEnum.dbWrongRecordAction);
            }
            catch
            {
                access.Rollback();
                throw;
            }
        }

        /// <summary>
        /// Reports the template's settings to a caller choosing a responsible user. With an unknown
        /// ID both outs stay false and null is returned. Otherwise changeableResponsibility mirrors
        /// voreinstellungaenderbar, defaultUser is true when benutzerabhaengig is 0, and the stored
        /// Verantwortlich name is matched against GetUsers.
        /// </summary>
        public User GetWorkflowResponsibility(string processSourceTableId, out bool changeableResponsibility, out bool defaultUser)
        {
            User responsibleUser = null;

            changeableResponsibility = false;
            defaultUser = false;

            Index sourceActiveIndex = _processSourceTable.Indexes.ActiveIndex;
            _processSourceTable.Indexes.SetActiveIndex("ID", OrgDbNavEnum.dbWrongRecordAction);

            if (_processSourceTable.Find(processSourceTableId, OrgDbNavEnum.dbWrongRecordAction))
            {
                changeableResponsibility = (bool)_processSourceTable.Fields["voreinstellungaenderbar"].Value;
                defaultUser = (int)_processSourceTable.Fields["benutzerabhaengig"].Value == 0;
                // An empty name skips the user lookup and leaves the result null. The match below
                // is an exact, case-sensitive string comparison, and with duplicate names the
                // first user wins.
                string userName = _processSourceTable.Fields["Verantwortlich"].Value.ToString();

                if (!string.IsNullOrEmpty(userName))
                {
                    // When the stored name matches no database user, null is returned.
                    responsibleUser = GetUsers().Where(user => user.Name == userName).FirstOrDefault();
                }
            }

            _processSourceTable.Indexes.SetActiveIndex(sourceActiveIndex, OrgDbNavEnum.dbWrongRecordAction);

            return responsibleUser;
        }

        /// <summary>
        /// Builds a new list on every call, copying Name and FullName of each database user into
        /// the model User type. The name comparison in GetWorkflowResponsibility runs against these
        /// Name values.
        /// </summary>
        public IList<User> GetUsers()
        {
            try
            {
                var users = new List<User>();

                foreach (braraVio.Interop.DbServer.User user in _database.Users)
                {
                    users.Add(new User(user.Name, user.FullName));
                }

                return users;
            }
            catch { throw; }
        }

        /// <summary>
        /// Reads the current record of the template process table, so a successful Find on it must
        /// come first. An EndDatum equal to the OLE Automation zero date becomes a null EndDate.
        /// </summary>
        private Process GetProcess()
        {
            try
            {
                return new Process(_processSourceTable.Fields["Betreff"].Value.ToString())
                {
                    Description = _processSourceTable.Fields["Kurzbeschreibung"].Value.ToString(),
                    EndDate = GetValueAsNullableDate((DateTime)_processSourceTable.Fields["EndDatum"].Value),
                    Memo = _processSourceTable.Fields["Memo"].Value.ToString(),
                    Responsible = _processSourceTable.Fields["Verantwortlich"].Value.ToString(),
                    Status = _processSourceTable.Fields["Status"].Value.ToString()
                };
            }
            catch { throw; }
        }

        private IList<Activity> GetWorkflowActivities()
        {
            try
            {
                Array fieldArray = FieldArray();
                // The result is taken as a two-dimensional array indexed [field, activity], the
                // layout ReadActivities expects. The order of requests in fieldArray fixes the
                // first index.
                var activitiyArray = _activitiesSourceTable.GetValues(ref fieldArray, -1, OrgDbGetValuesEnum.dbGetRows) as object[,];
                return ReadActivities(activitiyArray);
            }
            catch { throw; }
        }

        private object[] FieldArray()
        {
            var requests = new List<object>();

            AddRequestToList(requests, _activitiesSourceTable.Fields["Betreff"], FieldPosition.Subject);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Datum"], FieldPosition.Date);
            AddRequestToList(requests, _activitiesSourceTable.Fields["DatumBis"], FieldPosition.DateUntil);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Typ"], FieldPosition.Type);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Eingang"], FieldPosition.Entry);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Prioritaet"], FieldPosition.Priority);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Dauer"], FieldPosition.Duration);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Referenz"], FieldPosition.Reference);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Referenzdatum"], FieldPosition.ReferenceDate);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Verantwortlich"], FieldPosition.Responsible);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Erledigt"], FieldPosition.Completed);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Absender"], FieldPosition.Sender);
            AddRequestToList(requests, _activitiesSourceTable.Fields["AbsenderTechnisch"], FieldPosition.SenderTechnical);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Empfaenger"], FieldPosition.Recipient);
            AddRequestToList(requests, _activitiesSourceTable.Fields["EmpfaengerTechnisch"], FieldPosition.RecipientTechnical);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Memo"], FieldPosition.Memo);
            AddRequestToList(requests, _activitiesSourceTable.Fields["VorAlarm"], FieldPosition.PreAlarm);
            AddRequestToList(requests, _activitiesSourceTable.Fields["Dokument"], FieldPosition.Document);

            // Returned as an object array so the caller can pass it by ref as the Array argument
            // of GetValues.
            return requests.ToArray();
        }

        private void AddRequestToList(List<object> requests, object request, FieldPosition expectedPosition)
        {
            requests.Add(request);
        }

        /// <summary>
        /// Builds one Activity per index of the second dimension. Each cell is cast to the type its
        /// property needs, so a cell of another type throws InvalidCastException. The three
        /// optional dates pass through GetValueAsNullableDate.
        /// </summary>
        private IList<Activity> ReadActivities(object[,] activityArray)
        {
            IList<Activity> activities = new List<Activity>();

            // GetUpperBound is inclusive, hence the <= test; an upper bound of 2 reads activities
            // 0, 1 and 2.
            for (int i = 0; i <= activityArray.GetUpperBound(1); i++)
            {
                var activity = new Activity((string)activityArray[(int)FieldPosition.Subject, i])
                {
                    Date = GetValueAsNullableDate((DateTime)activityArray[(int)FieldPosition.Date, i]),
                    DateUntil = GetValueAsNullableDate((DateTime)activityArray[(int)FieldPosition.DateUntil, i]),
                    Type = (string)activityArray[(int)FieldPosition.Type, i],
                    Entry = (bool)activityArray[(int)FieldPosition.Entry, i],
                    Priority = (string)activityArray[(int)FieldPosition.Priority, i],
                    Duration = (DateTime)activityArray[(int)FieldPosition.Duration, i],
                    Reference = (string)activityArray[(int)FieldPosition.Reference, i],
                    ReferenceDate = GetValueAsNullableDate((DateTime)activityArray[(int)FieldPosition.ReferenceDate, i]),
                    Responsible = (string)activityArray[(int)FieldPosition.Responsible, i],
                    Completed = (bool)activityArray[(int)FieldPosition.Completed, i],
                    Sender = (string)activityArray[(int)FieldPosition.Sender, i],
                    SenderTechnical = (string)activityArray[(int)FieldPosition.SenderTechnical, i],
                    Recipient = (string)activityArray[(int)FieldPosition.Recipient, i],
                    RecipientTechnical = (string)activityArray[(int)FieldPosition.RecipientTechnical, i],
                    Memo = (string)activityArray[(int)FieldPosition.Memo, i],
                    PreAlarm = (DateTime)activityArray[(int)FieldPosition.PreAlarm, i],
                    Document = activityArray[(int)FieldPosition.Document, i]
                };

                activities.Add(activity);
            }

            return activities;
        }

        /// <summary>
        /// Only a value exactly equal to the OLE Automation zero date maps to null. Any other value
        /// is returned unchanged, even one a second later.
        /// </summary>
        private DateTime? GetValueAsNullableDate(DateTime value)
        {
            if (value == DateTime.FromOADate(0))
            {
                return null;
            }
            else
            {
                return value;
            }
        }

        /// <summary>
        /// Inserts one new row per template activity. Each row starts from the default record, so
        /// no value carries over from the previous activity.
        /// </summary>
        private void WriteWorkflowActivities(IList<Activity> activities, User responsible, bool defaultUser)
        {
            try
            {
                foreach (var activity in activities)
                {
                    _activitiesTable.Record = _activitiesTable.get_DefaultRecord();
                    _activitiesTable.Fields["Betreff"].Value = activity.Subject;
                    // Template dates are offsets from the parsed reference timestamp. A template
                    // Datum 2 days 8 hours after it yields now plus 2 days 8 hours. A null Date
                    // makes the nullable difference null, so the stored sum is null.
                    _activitiesTable.Fields["Datum"].Value = DateTime.Now + (activity.Date - DateTime.Parse("01.01.2000 00:00:00"));

                    // Without a DatumBis the default record's value stays in that field.
                    if (activity.DateUntil != null)
                    {
                        _activitiesTable.Fields["DatumBis"].Value = DateTime.Now + (activity.DateUntil - DateTime.Parse("01.01.2000 00:00:00"));
                    }

                    _activitiesTable.Fields["Typ"].Value = activity.Type;
                    _activitiesTable.Fields["Eingang"].Value = activity.Entry;
                    _activitiesTable.Fields["Prioritaet"].Value = activity.Priority;
                    _activitiesTable.Fields["Dauer"].Value = activity.Duration;
                    _activitiesTable.Fields["Referenz"].Value = activity.Reference;
                    _activitiesTable.Fields["Referenzdatum"].Value = activity.ReferenceDate;

                    // With defaultUser the template's responsible is kept; otherwise a given
                    // responsible's Name is used. With neither, the default record's value stays.
                    if (defaultUser)
                    {
                        _activitiesTable.Fields["Verantwortlich"].Value = activity.Responsible;
                    }
                    else if (responsible != null)
                    {
                        _activitiesTable.Fields["Verantwortlich"].Value = responsible.Name;
                    }
                    
                    _activitiesTable.Fields["Erledigt"].Value = activity.Completed;

                    // Absender is copied only when defaultUser is set; otherwise the field keeps
                    // its default record value.
                    if (defaultUser)
                    {
                        _activitiesTable.Fields["Absender"].Value = activity.Sender;
                    }

                    _activitiesTable.Fields["AbsenderTechnisch"].Value = activity.SenderTechnical;
                    _activitiesTable.Fields["Empfaenger"].Value = activity.Recipient;
                    _activitiesTable.Fields["EmpfaengerTechnisch"].Value = activity.RecipientTechnical;
                    _activitiesTable.Fields["Memo"].Value = activity.Memo;
                    _activitiesTable.Fields["VorAlarm"].Value = activity.PreAlarm;

                    // Document holds whatever GetValues returned, and the cast throws if it is
                    // another type. A document with an empty LinkName is stored as is. Otherwise a
                    // new link with that name is created through the Documents collection reached
                    // four Parent steps up from the field, and the link is stored.
                    if (activity.Document != null)
                    {
                        Document document = (Document)activity.Document;
                        Field field = _activitiesTable.Fields["Dokument"];
                        field.Value = document.LinkName.Length == 0 ? document : field.Parent.Parent.Parent.Parent.Documents.CreateLink(document.LinkName);
                    }

                    _activitiesTable.Insert();
                }
            }
            catch { throw; }
        }
    }
}
