/*
 * Attaches to a running Outlook process or starts a new one, then saves a mail item to the
 * database when it is sent or when its window closes unsent. OnSend and OnClose share the
 * _mailWasSent flag. A send saves the message and sets the flag, so the later close skips a second
 * save and only reports the final state through UpdateFields. Init must supply the database
 * provider before either handler runs.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Controllers;
using braraVio.Outlook.Synchronisation.Common.Utilities.IO;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Managers.Controllers
{
    internal sealed partial class MailController : IMailController
    {
        #region braraVio: class fields

        /// <summary>
        /// Set by OnSend and read by OnClose to decide whether the item still needs saving and
        /// discarding.
        /// </summary>
        private bool _mailWasSent;

        private Application _olApplication;
        private MailItem _olMailItem;
       
        private IDatabaseProvider _orgDbProvider;

        #endregion
        #region braraVio: class constructors

        public MailController()
        {
            SetOutlookInstance();
        }
        #endregion
        #region braraVio: interface methods

        public void Init(IMailBuilder mailBuilder, IDatabaseProvider orgDbProvider)
        {
            _mailBuilder = mailBuilder;
            _orgDbProvider = orgDbProvider;
        }
        #endregion
        #region braraVio: other class methods

        private void SetOutlookInstance()
        {
            // Attaching to the running process avoids starting a second Outlook. A MAPI logon
            // happens only when this code starts Outlook itself.
            if (Process.GetProcessesByName("OUTLOOK").Length > 0)
            {
                _olApplication = Marshal.GetActiveObject("Outlook.Application") as Application;
            }
            else
            {
                int tryCount = 0;
                while (true)
                {
                    try
                    {
                        _olApplication = new Application();
                        break;
                    }
                    catch (System.Exception)
                    {
                        // At most three attempts are made. The first two failures each wait one
                        // second, and the third rethrows the original exception.
                        if (++tryCount == 3)
                        {
                            throw;
                        }

                        Thread.Sleep(1000);
                    }
                }

                _olApplication.GetNamespace("MAPI").Logon("", "", Missing.Value, Missing.Value);
            }
        }

        private void Dispose()
        {
            // Two collect-and-wait rounds are run so that objects which become unreachable only
            // after the first round of finalizers are also collected.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        private void OnSend(ref bool cancel)
        {
            cancel = false;
            _mailWasSent = true;

            PutMailIntoDb();
        }

        private void OnClose(ref bool cancel)
        {
            cancel = false;

            if (!_mailWasSent)
            {
                PutMailIntoDb();
                _olMailItem.Close(OlInspectorClose.olDiscard);
                Dispose();
            }

            // This runs on every close, sent or not, so the provider always receives the final
            // sent state.
            _orgDbProvider.UpdateFields(_mailWasSent);
        }

        private void PutMailIntoDb()
        {
            string tempPath = TemporaryFileUtils.GetTempFile();
            // The message is written as a Unicode MSG to a fresh temporary path, and the provider
            // receives that path plus the plain body text.
            _olMailItem.SaveAs(tempPath, OlSaveAsType.olMSGUnicode);

            _orgDbProvider.Save(tempPath, _olMailItem.Body);
        }

        #endregion
    }
}
