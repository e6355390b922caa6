/*
 * Wraps the OneNote COM application to open pages by id and builds RecordLink values that point to
 * OneNote pages. The constructor creates the COM application instance, which ShowOneNotePage uses;
 * CreateOneNoteLink is static and needs none. Failures are logged and shown in ErrorWindow instead
 * of being thrown to the caller.
 */
using System;
using System.Windows;
using Microsoft.Office.Interop.OneNote;
using log4net;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    internal class OneNoteTasks
    {
        /// <summary>
        /// Left null when COM creation fails in the constructor.
        /// </summary>
        private readonly Microsoft.Office.Interop.OneNote.Application _onApp;
        private static readonly ILog Logger = LogManager.GetLogger(typeof(MainWindow));

        public OneNoteTasks()
        {
            try
            {
                _onApp = new ApplicationClass();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at OneNoteTasks: ", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        public static RecordLink CreateOneNoteLink(string pageId, string description,
                                                   string oneNoteIdentifier, string linkDescription)
        {
            try
            {
                if (String.IsNullOrEmpty(pageId))
                    return RecordLink.EmptyRecordLink;

                // The third argument is a backslash-joined path: linkDescription "Tasks" and
                // description "Call" give "\Tasks\Call".
                return new RecordLink(pageId, oneNoteIdentifier, @"\" + linkDescription + @"\" + description, description);
            }
            catch (Exception ex)
            {
                Logger.Error("CreateOneNoteLink: ", ex);

                ErrorWindow.ShowErrorWindow(ex);

                // On failure the caller gets the empty link instead of an exception.
                return RecordLink.EmptyRecordLink;
            }
        }

        /// <summary>
        /// Opens OneNote Page via the OneNote Interface and passes teh page id
        /// </summary>
        /// <param name="pageId">The Page id of the page to display</param>
        public void ShowOneNotePage(string pageId)
        {
            try
            {
                // A null or empty id is ignored, and nothing is opened.
                if (!String.IsNullOrEmpty(pageId))
                    _onApp.NavigateTo(pageId);
            }
            catch (Exception ex)
            {
                Logger.Error("Show OneNote Page exception: ", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }
    }
}
