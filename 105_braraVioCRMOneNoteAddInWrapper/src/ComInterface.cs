/*
 * Lets a COM client pass a data application object to a OneNote add-in and later ask whether the
 * handover worked. SetOneNoteReference clears the flag, then Initialize starts OneNote through
 * interop, finds the add-in in COMAddIns and calls RegisterApplication on its late-bound Object.
 * Only a completed call sets the flag that IsOneNoteReferenceSet returns. Apart from a null
 * argument, failures are shown in message boxes or ignored, never thrown.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;



namespace braraVio.CRM.OneNote.AddIn.Wrapper
{

    [ComVisible(true)]
    [Guid("0F916C64-AF7B-4566-B970-F802C05B55B8")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("braraVio.CRM.OneNote.AddIn.Wrapper.ComInterface")]
    public class ComInterface : IComInterface
    {
        private bool _isOneNoteReferenceSet;
        public void SetOneNoteReference(Interop.Data.Application orgData)
        {
            // Resetting first means a failed or skipped attempt reports false even after an
            // earlier success.
            _isOneNoteReferenceSet = false;
            Initialize(orgData);
        }

        public bool IsOneNoteReferenceSet
        {
            get { return _isOneNoteReferenceSet; }
        }

        /// <summary>
        /// Sends the application to the AddIn
        /// </summary>
        private void Initialize(Interop.Data.Application orgData)
        {
            if (orgData == null)
            {
                // This check sits outside the try blocks, so the exception reaches the caller.
                throw new ArgumentNullException("orgData");
            }

            try
            {
                // A COMException from here is swallowed by the outer catch with no message.
                var oneNoteApp = new Microsoft.Office.Interop.OneNote.Application();
                var comAddIns = oneNoteApp.COMAddIns as Microsoft.Office.Core.COMAddIns;

                if (comAddIns == null)
                {
                    // Returns with the flag still false and without telling the user.
                    return;
                }

                try
                {
                    //accessing the AddIn
                    object addInId = "braraVio.CRM.OneNote.AddIn.Ribbon.7"; 
                    // Any exception from this lookup or the registration below is caught by the
                    // inner handler, which shows a warning instead.
                    Microsoft.Office.Core.COMAddIn comAddIn = comAddIns.Item(ref addInId);

                    if (comAddIn != null)
                    {
                        // dynamic resolves RegisterApplication at run time, so a missing method
                        // fails only when called.
                        dynamic addInObject = comAddIn.Object;
                        addInObject.RegisterApplication(orgData);
                        _isOneNoteReferenceSet = true;
                    }
                }
                catch (Exception)
                {
                    MessageBox.Show("Es konnte keine Verbindung zu braraVio AddIn in OneNote hergestellt werden." + Environment.NewLine +
                                    "Bitte prüfen Sie, ob das AddIn aktiviert ist.", "braraVio OneNote-AddIn wrapper", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            catch (COMException)
            {
                //OneNote ist nicht installiert
            }
            catch (Exception ex)
            {
                // Non-COM errors from creating OneNote or reading COMAddIns show the message and
                // stack trace.
                MessageBox.Show(ex.Message + Environment.NewLine + Environment.NewLine + ex.StackTrace, "braraVio OneNote-Addin wrapper", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
