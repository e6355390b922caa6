/*
 * Connects the active OneNote page to records in the braraVio database and to a task manager
 * reached through the dynamic TmProxy. The task methods create, check off or sync a OneNote task
 * page and mirror its done state into the OSTM_Tasks table, matched on the page ID through the
 * LinkID index. The activity methods create or extend a row in the Aktivitaeten table, store a
 * OneNote page link in its document fields and write a braraVio link back onto the page. OneApp
 * must be set before any call, and OrgData must be set before any database work, because setting
 * OrgData is what loads _db and _aktivityTable.
 */
using Microsoft.Office.Interop.OneNote;
using braraVio.CRM.Model;
using braraVio.CRM.OneNote.AddIn.Properties;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Application = braraVio.Interop.Data.Application;

namespace braraVio.CRM.OneNote.AddIn
{
    public class Repository
    {

        public Repository()
        {
            // The version string is read once here and later fills the version slot of the
            // page-update template when activity links are written.
            _officeVersion = OneNoteTools.GetOfficeVersionForOneNoteXml();
        }

        #region Definitions

        private const string _taskType = "OneNote";

        enum ObjectType
        {
            Notebook,
            Section,
            SectionGroup,
            Page,
            SelectedPages,
            PageObject
        }

        enum TaskState
        {
            Undone = 0,
            Done = 1,
            Unchanged = 2
        }

        #endregion

        #region Properties

        private Database _db;
        private Table _aktivityTable;
        private string _officeVersion;
        public dynamic TmProxy { get; set; }
        public Application OrgData
        {
            get { return _orgData; }
            set
            {
                // A null value clears _orgData but leaves _db and _aktivityTable from the previous
                // connection in place; the activity methods check OrgData, so they still refuse to
                // run.
                _orgData = value;
                if (_orgData != null)
                {
                    _db = _orgData.Database;
                    _aktivityTable = _db.Tables["Aktivitaeten"];
                }
            }
        }

        private Application _orgData;
        public Microsoft.Office.Interop.OneNote.Application OneApp
        {
            get { return _oneApp; }
            // Null assignments are ignored, so once set, OneApp can never be cleared back to null.
            set { if (value != null) _oneApp = value; }
        }
        private Microsoft.Office.Interop.OneNote.Application _oneApp;

        #endregion

        #region Task Methods

        /// <summary>
        /// Copies the active page into a new page in the same section, marks the copy as a task and
        /// registers it with the task manager. It returns the proxy's result, or an error text on
        /// any failure.
        /// </summary>
        public string CreateTask()
        {
            try
            {
                if (TmProxy==null)
                {
                    return ("braraVio Aufgaben-Manager ist nicht mit braraVio OneNote-AddIn verbunden!");
                }

                // Find page-parameter
                var sectionId = GetActiveObjectId(ObjectType.Section);
                // The section name and title are read before the new page exists, while the source
                // page is still the active one.
                var sectionName = GetSectionName(sectionId);
                var taskPageTitle = GetPageTitle();

                //Seite mit der (Verknüfung der) Aufgabe
                XDocument page = XDocument.Parse(GetActivePageContent());
                XNamespace nm = page.Root.Name.Namespace;

                string pageId;
                OneApp.CreateNewPage(sectionId, out pageId);
                // Pointing the copied XML at the new page ID makes the following update write into
                // the new page and leaves the source page unchanged.
                page.Root.SetAttributeValue("ID", pageId);

                // Remove all "objectID" attributes
                foreach (XElement description in page.Descendants(nm + "Outline"))
                {
                    // Without their old object IDs, outlines are added to the new page as new
                    // objects instead of referring to objects that belong to the source page.
                    description.SetAttributeValue("objectID", null);
                }

                foreach (XElement description in page.Descendants(nm + "OEChildren"))
                {
                    description.SetAttributeValue("objectID", null);
                }

                OneApp.UpdatePageContent(page.ToString(), DateTime.MinValue);

                //Aufgabe auf der Aufgabenseite anlegen
                string updateXml = Resources.OneNoteXmlTaskTag;
                // The resource template takes "2013", the new page ID and the source page title as
                // its format arguments, in that order.
                OneApp.UpdatePageContent(string.Format(updateXml, "2013", pageId, taskPageTitle));
                OneApp.NavigateTo(pageId);

                // The task is created only after the page exists, because the page ID serves as
                // its link. The "as string" cast yields null if the proxy returns anything other
                // than a string.
                return TmProxy.CreateOneNoteTask(taskPageTitle, _db.Users.CurrentUser.Name, null, pageId, _taskType,sectionName) as string;

            }
            catch (Exception ex)
            {
                return "Exception in CreateTask: " + ex.Message;
            }
        }

        public string CheckOffTask()
        {
            try
            {
                if (TmProxy == null)
                {
                    return ("braraVio Aufgaben-Manager ist nicht mit braraVio OneNote-AddIn verbunden!");
                }

                string titleText = GetPageTitle();
                string pageId = GetActiveObjectId(ObjectType.Page);
                string updateXml = Resources.OneNoteXmlTaskCheckOff;
                // The page is marked in OneNote first; SetTaskDone then updates the database row
                // only if one is linked to this page ID.
                OneApp.UpdatePageContent(string.Format(updateXml, "2013", pageId, titleText));
                SetTaskDone(pageId);
                return (string.Empty);
            }
            catch (Exception ex)
            {
                return "Exception in CheckOffTask: " + ex.Message;
            }
        }

        /// <summary>
        /// Reconciles the completed flag of the title tag with the linked OSTM_Tasks row, and
        /// writes to whichever side is older. It returns an empty string on success.
        /// </summary>
        public string SyncTask()
        {
            try
            {
                if (TmProxy == null)
                {
                    return ("braraVio Aufgaben-Manager ist nicht mit braraVio OneNote-AddIn verbunden!");
                }

                string pageId = GetActiveObjectId(ObjectType.Page);

                XDocument page = XDocument.Parse(GetActivePageContent());
                XNamespace nm = page.Root.Name.Namespace;
                string modifiedTime = page.Root.Attribute("lastModifiedTime").Value;
                // AdjustToUniversal keeps the trailing Z as UTC, so the value can be compared with
                // the row's ModifiziertAm in SyncTaskDoneUndone.
                DateTime oneNoteModifiedTaskTime = DateTime.ParseExact(modifiedTime, "yyyy-MM-ddTHH:mm:ss.fffZ", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal);
                // The page is expected to carry a Tag in the first OE of its Title. If it does
                // not, the chained calls throw and the catch turns that into the error text.
                bool oneNoteTaskIsDone = bool.Parse(page.Root.Element(nm + "Title").Element(nm + "OE").Element(nm + "Tag").Attribute("completed").Value);
                TaskState taskState = SyncTaskDoneUndone(pageId, oneNoteTaskIsDone, oneNoteModifiedTaskTime);

                if (taskState != TaskState.Unchanged)
                {
                    //OneNote-Aufgabe ändern
                    page.Root.Element(nm + "Title").Element(nm + "OE")
                        .Element(nm + "Tag").SetAttributeValue("completed", taskState == TaskState.Done ? "true" : "false");
                    // The page is rewritten only when the database row is newer and disagrees with
                    // the page.
                    OneApp.UpdatePageContent(page.ToString(), DateTime.MinValue);
                }
                return (string.Empty);
            }
            catch (Exception ex)
            {

                return "Exception in SyncTask: " + ex.Message;
            }
        }

        #endregion

        #region Activity Methods

        /// <summary>
        /// Creates a page in the active section, opens it, and then creates an activity for it, in
        /// that order.
        /// </summary>
        public void NewSiteNewActivity()
        {
            //Neuen Notiz(seite) und neue Aktivität Anlegen
            try
            {
                if (OrgData == null)
                {
                    throw new Exception("Es gibt keine verbindung mit braraVio Datenbank!");
                }

                var sectionId = GetActiveObjectId(ObjectType.Section);
                string pageId;
                OneApp.CreateNewPage(sectionId, out pageId);
                OneApp.NavigateTo(pageId);

                CreateActivity(pageId);
            }
            catch
            {
                throw;
            }
        }

        public void CurrentSiteNewActivity()
        {
            //Neue Aktivität zur aktuellen Seite anlegen
            try
            {
                if (OrgData == null)
                {
                    throw new Exception("Es gibt keine verbindung mit braraVio Datenbank!");
                }
                var pageId = GetActiveObjectId(ObjectType.Page);
                CreateActivity(pageId);

            }
            catch
            {
                throw;
            }
        }

        public void CurrentSiteCurrentActivity()
        {
            //Verweis auf diese Seite der aktuellen Aktivität hinzufügen
            try
            {
                if (OrgData == null)
                {
                    throw new Exception("Es gibt keine verbindung mit braraVio Datenbank!");
                }

                var pageId = GetActiveObjectId(ObjectType.Page);

                // The link points at whichever Aktivitaeten record is currently positioned,
                // labelled with its Betreff field. An empty Betreff gives a null label.
                Hyperlink pLinkToAktivity = new Hyperlink(_aktivityTable.Name, _aktivityTable.RecordOid, _aktivityTable.Fields["Betreff"].Value?.ToString());
                string hyperlink = pLinkToAktivity.GetBraraVioUrl();
                string notebookXmlLink = Resources.OneNoteUpdateXmlPage;
                OneApp.UpdatePageContent(string.Format(notebookXmlLink, _officeVersion, pageId, hyperlink), DateTime.MinValue);

                string linkToPage;
                OneApp.GetHyperlinkToObject(pageId, "", out linkToPage);

                // The page link goes into the first empty slot among Dokument, Dokument2 and
                // Dokument3. When all three are filled, the method returns before Write, so no
                // slot is overwritten, but the braraVio link has already been added to the page.
                if (_aktivityTable.Fields["Dokument"].Document == null)
                {
                    _aktivityTable.Fields["Dokument"].Value = _db.Documents.CreateLink(linkToPage);
                }else if( _aktivityTable.Fields["Dokument2"].Document == null)
                {
                    _aktivityTable.Fields["Dokument2"].Value = _db.Documents.CreateLink(linkToPage);
                }else if( _aktivityTable.Fields["Dokument3"].Document == null)
                {
                    _aktivityTable.Fields["Dokument3"].Value = _db.Documents.CreateLink(linkToPage);
                }
                else
                {
                    return;
                }
                _aktivityTable.Write();

            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Inserts a new activity row that links to the page, then writes a link to that row onto
        /// the page.
        /// </summary>
        private void CreateActivity(string pageId)
        {
            try
            {
                
                //Seitelink in Datenbank schreiben
                string pLink;
                OneApp.GetHyperlinkToObject(pageId, "", out pLink);

                // Starting from the default record means that no field values from a previously
                // positioned row are carried into the insert.
                _aktivityTable.Record = _aktivityTable.DefaultRecord;

                _aktivityTable.Fields["Typ"].Value = "Intern";
                _aktivityTable.Fields["Betreff"].Value = GetPageTitle();
                _aktivityTable.Fields["Dokument"].Value = _db.Documents.CreateLink(pLink);

                _aktivityTable.Insert();
                // RecordOid is read after Insert, so the page links to the row just created.
                Hyperlink pLinkToAktivity = new Hyperlink(_aktivityTable.Name, _aktivityTable.RecordOid, "braraVio-Aktivität");
                string hyperlink = pLinkToAktivity.GetBraraVioUrl();
                string notebookXmlLink = Resources.OneNoteUpdateXmlPage;
                OneApp.UpdatePageContent(string.Format(notebookXmlLink, _officeVersion, pageId, hyperlink), DateTime.MinValue);
            }
            catch
            {
                throw;
            }
        }

        #endregion

        #region Getter methods

        private string GetPageTitle()
        {

            XDocument pageContent = XDocument.Parse(GetActivePageContent());
            // This takes the first element of the page XML and returns the value of the attribute
            // that follows its ID attribute. It throws if there is no ID attribute or no attribute
            // after it.
            return pageContent.Descendants().FirstOrDefault().Attribute("ID").NextAttribute.Value;
        }

        private string GetSectionName(string sectionId)
        {

            string content;
            OneApp.GetHierarchy(sectionId, HierarchyScope.hsSections, out content);
            var document = XDocument.Parse(content);
            // The first element of the returned hierarchy is the section itself, so its Name
            // attribute is taken.
            return document.Descendants().FirstOrDefault().Attribute("Name").Value;
        }

        private string GetActivePageContent()
        {
            string pageId = GetActiveObjectId(ObjectType.Page);
            string content;
            OneApp.GetPageContent(pageId, out content);
            return content;
        }

        /// <summary>
        /// Looks through all OneNote windows and takes the requested ID from an active one; if
        /// several are active, the last one wins. The result is empty when no window is active, and
        /// also for SelectedPages and PageObject, which the switch does not handle.
        /// </summary>
        private string GetActiveObjectId(ObjectType obj)
        {
            string output = string.Empty;

            int numOpenNotebooks = OneApp.Windows.Count;

            foreach (Window window in OneApp.Windows)
            {
                if (window.Active)
                {
                    switch (obj)
                    {
                        case ObjectType.Notebook:
                            output = window.CurrentNotebookId;
                            break;
                        case ObjectType.Section:
                            output = window.CurrentSectionId;
                            break;
                        case ObjectType.SectionGroup:
                            output = window.CurrentSectionGroupId;
                            break;
                        case ObjectType.Page:
                            output = window.CurrentPageId;
                            break;
                    }
                }
            }
            return output;
        }

        #endregion

        #region braraVio Db access

        private void SetTaskDone(string pageId)
        {
            try
            {
                Table task = _db.Tables["OSTM_Tasks"];
                task.Indexes.SetActiveIndex("LinkID");

                // Find uses the LinkID index set just above, so the lookup matches the stored
                // OneNote page ID. When no row matches, nothing is written.
                if (task.Find(pageId))
                {
                    task.Fields["DoneInPercent"].Value = 100;
                    task.Fields["Status"].Value = 5;
                    task.Fields["DoneBy"].Value = _db.Users.CurrentUser.Name;
                    task.Write();
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns Done or Undone only when the database row is newer and the OneNote page must
        /// change. When OneNote is newer, it writes the page state into the row and returns
        /// Unchanged, because the page already holds that state.
        /// </summary>
        private TaskState SyncTaskDoneUndone(string pageId, bool oneNoteTaskIsDone, DateTime oneNoteModifiedTaskTime)
        {
            Table task = _db.Tables["OSTM_Tasks"];
            task.Indexes.SetActiveIndex("LinkID");

            if (task.Find(pageId))
            {
                // This parses as (DoneInPercent == 100) == oneNoteTaskIsDone. For example,
                // DoneInPercent 100 with the page marked completed gives true == true, so nothing
                // changes.
                if ((int)task.Fields["DoneInPercent"].Value == 100 == oneNoteTaskIsDone)
                {
                    // Kein änderung
                    return TaskState.Unchanged;
                }
                // If the row was modified after the page, for example row at 10:05 and page at
                // 10:00 in the same time base, the row's state wins. A tie counts as a OneNote
                // change.
                if ((DateTime)task.Fields["ModifiziertAm"].Value > oneNoteModifiedTaskTime)
                {
                    //ostm änderung
                    if ((int)task.Fields["DoneInPercent"].Value == 100)
                    {
                        return TaskState.Done;
                    }
                    else
                    {
                        return TaskState.Undone;
                    }
                }
                else
                {
                    //Onenote änderung
                    task.Fields["DoneInPercent"].Value = oneNoteTaskIsDone ? 100 : 0;
                    task.Fields["Status"].Value = oneNoteTaskIsDone ? 5 : 0;
                    task.Fields["DoneBy"].Value = oneNoteTaskIsDone ? _db.Users.CurrentUser.Name : string.Empty;
                    task.Write();
                    return TaskState.Unchanged;
                }

            }
            // A page with no linked row is reported as Unchanged, so SyncTask leaves it alone.
            return TaskState.Unchanged;
        }

        #endregion


    }
}
