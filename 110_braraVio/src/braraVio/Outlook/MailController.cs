/*
 * Connects to Outlook and handles the life of one mail item whose content is stored back into a
 * database record. The constructor obtains an Outlook application, either the running instance or
 * a newly started and logged-on one, and prepares a MailBuilder and a DatabaseProvider for the
 * given table, field and record. The send and close handlers save the mail as a Unicode MSG file
 * and pass that file to the provider. _mailWasSent, set on send, decides whether closing saves and
 * discards the item, and it is also passed to the provider's field update.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using log4net;
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using Exception = System.Exception;
using ItemEvents_10_CloseEventHandler = Microsoft.Office.Interop.Outlook.ItemEvents_10_CloseEventHandler;

namespace braraVio.Outlook
{
    internal sealed class MailController
    {
        #region Fields

        private Application _outlook;
        private MailItem _mail;
        /// <summary>
        /// Set only in OnSend; it makes OnClose skip the save-and-discard step for a mail that has
        /// already been sent.
        /// </summary>
        private bool _mailWasSent;
        private readonly MailBuilder _mailBuilder;
        private readonly DatabaseProvider _orgProvider;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        #endregion



        #region Creating mail items

        public MailController(Database database, string table, string field, string recordOid)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            SetOutlookInstance();

            _mailBuilder = new MailBuilder(database);
            _orgProvider = new DatabaseProvider(database, table, field, recordOid);

            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        /// <summary>
        /// Grabs the running outlook instance or creates an instance of outlook if none exists.
        /// </summary>
        /// <exception cref="COMException"/>
        /// <exception cref="Exception"/>
        private void SetOutlookInstance()
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            // Outlook is attached to when a process named OUTLOOK is running; otherwise a new
            // instance is created.
            if (Process.GetProcessesByName("OUTLOOK").Length != 0)
            {
                _outlook = Marshal.GetActiveObject("Outlook.Application") as Application;
                if (Log.IsInfoEnabled) Log.Info("Currently active outlook instances successfully grabbed");
            }
            else
            {
                // Creation is tried up to three times with a one-second pause between attempts;
                // the third failure is rethrown.
                var retries = 0;
                while (true)
                {
                    try
                    {
                        _outlook = new Application();
                        break;
                    }
                    catch (Exception) // COMException
                    {
                        if (++retries == 3)
                        {
                            throw;
                        }
                        Thread.Sleep(1000);
                    }
                }

                // A newly created instance is logged on to the MAPI namespace before use.
                _outlook.GetNamespace("MAPI").Logon("", "", Missing.Value, Missing.Value);

                if (Log.IsInfoEnabled) Log.Info("Successfull created new outlook instance");
            }

            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        #endregion



        #region Reencloseing

        /// <summary>
        /// Clears cancel so the send goes ahead, then records the mail in the database.
        /// </summary>
        private void OnSend(ref bool cancel)
        {
            if (Log.IsInfoEnabled) Log.Info("Mail successfully sent.");
            cancel = false;
            _mailWasSent = true;
            PutMailIntoDb();
        }

        /// <summary>
        /// An unsent mail is still saved to the database, then closed with its changes discarded;
        /// the sent flag is passed to the field update in both cases.
        /// </summary>
        private void OnClose(ref bool cancel)
        {
            cancel = false;

            if (!_mailWasSent)
            {
                PutMailIntoDb();
                ((_MailItem)_mail).Close(OlInspectorClose.olDiscard);
                // Collects garbage after the item is closed so that COM wrappers which are no
                // longer reachable can be finalized.
                Dispose();
            }

            _orgProvider.UpdateFields(_mailWasSent);
        }

        private void PutMailIntoDb()
        {
            string path = Common.GetTempFile();
            // The mail is written as a Unicode MSG file to a temp path, and the provider receives
            // that path together with the plain-text body.
            _mail.SaveAs(path, OlSaveAsType.olMSGUnicode);
            _orgProvider.Save(path, _mail.Body);
        }

        private void Dispose()
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            // Two collect-and-wait rounds are run, so objects made collectable by finalizers that
            // ran in the first round are gathered in the second.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();

            if (Log.IsInfoEnabled) Log.Info("Obsolete RCW's disposed");
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }
        #endregion
    }
}
