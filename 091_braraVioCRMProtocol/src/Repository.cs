using braraVio.CRM.Model;
using braraVio.CRM.Protocol.Resources.Localization;
using System;
using System.Threading;
using System.Windows;

namespace braraVio.CRM.Protocol
{
    /// <summary>
    /// Holds the connected application and navigates to records given by URL
    /// </summary>
    public class Repository
    {
        #region Properties
        private Interop.Data.Application _orgData;

        public Interop.Data.Application OrgData
        {
            get
            {
                return _orgData;
            }
            set
            {
                // Null is ignored, so once a data application is set, OrgData never returns to
                // null.
                if (value != null)
                {
                    _orgData = value;
                }
            }
        }

        public int OrgDataPID { get; set; }

        public Guid DatabaseGUID { get; set; }

        #endregion Properties

        #region Methods

        public void NavigateToURL(string url)
        {
            string tableName = String.Empty;
            string oid = String.Empty;
            string workspace = String.Empty;
            string workspaceGroup = String.Empty;


            try
            {
                if (url.Contains("braravio://"))
                {
                    url = url.ToUpper();
                    // Everything after the first "/?" is split on '&'; without "/?", IndexOf gives
                    // -1 and the split starts at the second character.
                    string[] splits = url.Substring(url.IndexOf("/?") + 2).Split("&".ToCharArray());

                    // Keys are matched with Contains in the order TABLE, OID, WS, WSG, and the
                    // first match wins; a repeated key keeps its last value.
                    foreach (string split in splits)
                    {
                        if (split.Contains("TABLE="))
                        {
                            tableName = split.Replace("TABLE=", "");
                            continue;
                        }

                        if (split.Contains("OID="))
                        {
                            oid = split.Replace("OID=", "");
                            continue;
                        }

                        if (split.Contains("WS="))
                        {
                            workspace = split.Replace("WS=", "");
                            continue;
                        }

                        if (split.Contains("WSG="))
                        {
                            workspaceGroup = split.Replace("WSG=", "");
                            continue;
                        }
                    }

                    // The record is opened only if both a table and an OID are given and the table
                    // exists and is readable; otherwise the same not-found message is shown.
                    if (!string.IsNullOrEmpty(tableName) && _orgData.Database.Tables.IsItem(tableName) && _orgData.Database.Tables[tableName].CanRead && !string.IsNullOrEmpty(oid))
                    {
                        // The OID is wrapped in braces to form the record id.
                        var link = new RecordLink("{" + oid + "}", tableName);
                        link.WorkspaceName = workspace;
                        link.WorkspaceGroupName = workspaceGroup;
                        if (!new RecordLinkService(_orgData).ShowInApplication(link))
                            MessageBox.Show(String.Format(Strings.Info_TableRecordNotFound, Environment.NewLine + Environment.NewLine, tableName, Environment.NewLine, oid), Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    }
                    else
                    {
                        MessageBox.Show(String.Format(Strings.Info_TableRecordNotFound, Environment.NewLine + Environment.NewLine, tableName, Environment.NewLine, oid), Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    }
                }
                else
                {
                    MessageBox.Show(String.Format(Strings.Info_InvalidUrl, url), Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
            catch (Exception ex)
            {
                // The error window is shown on its own STA thread, since WPF windows require STA,
                // so this method returns without waiting for the dialog.
                Thread backgroundThread = new Thread(delegate ()
                {
                    ErrorWindow.ShowErrorWindow(ex, null);
                });
                backgroundThread.SetApartmentState(ApartmentState.STA);
                backgroundThread.Start();
            }
        }
        #endregion Methods
    }
}
