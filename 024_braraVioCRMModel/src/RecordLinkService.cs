/*
 * Opens the record described by a RecordLink in the application object given to the constructor.
 * ShowInApplication checks that the table exists and is readable, and picks a workspace when the
 * link names none that exists. It then activates whichever usable workspace group and workspace
 * the link names, makes the table active and finds the record. Workspace choice falls through the
 * current user's preferences, then the table's properties, then SetWorkspace, which searches
 * usable workspaces for a table layout frame of the table or of one of its primary masters. The
 * chosen names are written back into the caller's RecordLink, and SetWorkspace's results are
 * cached per table name for the life of the service.
 */
namespace braraVio.CRM.Model
{
    using System;
    using System.Linq;
    using System.Collections.Generic;
    using Interop.DbServer;
    using Interop.Data;

    public class RecordLinkService
    {
        /// <summary>
        /// A null application throws at once; the workspace cache starts empty.
        /// </summary>
        public RecordLinkService(Application orgData)
        {
            if (orgData == null)
            {
                throw new ArgumentNullException("orgData", "orgData is null");

            }
            this._orgData = orgData;
            this._tableWorkspaceDictionary = new Dictionary<string, string>();
        }

        /// <summary>
        /// It activates the workspace group and workspace specified on the record link
        /// and finds and activates the record specified on the record link.
        /// </summary>
        /// <param name="recordLink"></param>
        /// <returns></returns>
        public bool ShowInApplication(RecordLink recordLink)
        {
            // A link whose id and table are both empty strings equals the shared empty link and is
            // rejected before anything changes.
            if (recordLink.Equals(RecordLink.EmptyRecordLink))
            {
                return false;
            }

            // Check if table exists and show its records
            Table activeTable;
            // The table must be named, exist and be readable. Otherwise false is returned with no
            // workspace or table changed.
            if (!String.IsNullOrEmpty(recordLink.TableName)
                && this._orgData.Database.Tables.IsItem(recordLink.TableName)
                && this._orgData.Database.Tables[recordLink.TableName].CanRead)
            {
                activeTable = this._orgData.Database.Tables[recordLink.TableName];
            }
            else
            {
                return false;
            }

            // If workspaceGroup and workspace isn't specified, find based on table
            if (String.IsNullOrEmpty(recordLink.WorkspaceName) ||
                !this._orgData.Workspaces.IsItem(recordLink.WorkspaceName))
            {
                // Runs when the link names no workspace or one that doesn't exist. It may
                // overwrite WorkspaceName and WorkspaceGroupName on the caller's link.
                this.SetWorkspaceGroupWorkspace(recordLink, activeTable);
            }

            // Nothing is activated unless at least one name is valid and usable. Each name is then
            // checked again on its own, and the group is set before the workspace.
            if ((!String.IsNullOrEmpty(recordLink.WorkspaceGroupName)
                && this._orgData.WorkspaceGroups.IsItem(recordLink.WorkspaceGroupName)
                && this._orgData.WorkspaceGroups[recordLink.WorkspaceGroupName].CanUse)
                ||
                (!String.IsNullOrEmpty(recordLink.WorkspaceName)
                && this._orgData.Workspaces.IsItem(recordLink.WorkspaceName)
                && this._orgData.Workspaces[recordLink.WorkspaceName].CanUse))
            {
                if (!String.IsNullOrEmpty(recordLink.WorkspaceGroupName)
                    && this._orgData.WorkspaceGroups.IsItem(recordLink.WorkspaceGroupName)
                    && this._orgData.WorkspaceGroups[recordLink.WorkspaceGroupName].CanUse)
                {
                    this._orgData.WorkspaceGroups.ActiveWorkspaceGroup = this._orgData.WorkspaceGroups[recordLink.WorkspaceGroupName];
                }

                if (!String.IsNullOrEmpty(recordLink.WorkspaceName)
                    && this._orgData.Workspaces.IsItem(recordLink.WorkspaceName)
                    && this._orgData.Workspaces[recordLink.WorkspaceName].CanUse)
                {
                    this._orgData.Workspaces.ActiveWorkspace = this._orgData.Workspaces[recordLink.WorkspaceName];
                }
            }

            // The record lookup runs even when no workspace could be activated, and its result is
            // the method's result.
            return this.SetActiveTable(activeTable, recordLink.RecordIdOrOid);
        }

        /// <summary>
        /// Makes the table active, then looks the record up by oid when idOrOid parses as a GUID
        /// that is not Guid.Empty, or by the ID index otherwise. Any exception during the lookup
        /// yields false.
        /// </summary>
        private bool SetActiveTable(Table table, string idOrOid)
        {
            this._orgData.ActiveTable = table;
            Guid tableOid;
            // Guid.TryParse accepts the GUID with or without braces, and the unchanged string is
            // passed to FindOid.
            if (Guid.TryParse(idOrOid, out tableOid) && tableOid != Guid.Empty)
            {
                try
                {
                    return table.FindOid(idOrOid);
                }
                catch
                {
                    return false;
                }
            }
            else
            {
                // Without an index named ID the record can't be looked up by id.
                if (!table.Indexes.IsItem("ID"))
                {
                    return false;
                }
                // The active index name is saved so the finally block can restore it. If reading
                // it throws, activeIndex stays empty and no restore happens.
                string activeIndex = string.Empty;
                try
                {
                    activeIndex = table.Indexes.ActiveIndex.Name;
                    table.Indexes.SetActiveIndex("ID");
                    // Braces are removed before searching, so "{123}" is searched as "123".
                    return table.Find(idOrOid.Replace("{", "").Replace("}", ""));
                }
                catch (Exception)
                {
                    return false;
                }
                finally
                {
                    if (!string.IsNullOrEmpty(activeIndex))
                    {
                        table.Indexes.SetActiveIndex(activeIndex);
                    }
                }
            }
        }

        private void SetWorkspaceGroupWorkspace(RecordLink recordLink, Table table)
        {
            // 1.: User has a "preferred workspace" registered, e.g.
            // CU_File=CU_File_Preferred
            var currentUser = this._orgData.Database.Users.CurrentUser;
            // The user property holds one entry per line in the form Table=Workspace|Group. For
            // table CU_File, the line "CU_File=Sales|Main" gives WorkspaceName "Sales" and
            // WorkspaceGroupName "Main".
            if (currentUser.PrivateProperties.IsItem("DefaultWorkspaces"))
            {
                string[] defaultWorkspaceList = ((string)currentUser.PrivateProperties["DefaultWorkspaces"].Value).Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
                for (int counter = 0; counter < defaultWorkspaceList.Length; counter++)
                {
                    // The first line that contains the table name followed by '=' is used, and the
                    // search stops there.
                    if (defaultWorkspaceList[counter].Contains(recordLink.TableName + "="))
                    {
                        var strings = defaultWorkspaceList[counter].Split(new string[] { "|" }, StringSplitOptions.None);
                        // Skips TableName.Length + 1 characters, the "Table=" prefix, and trims
                        // the rest. For example, "CU_File=Sales " gives "Sales".
                        recordLink.WorkspaceName = strings[0].Substring(recordLink.TableName.Length + 1).Trim();
                        if (strings.Length > 1)
                        {
                            recordLink.WorkspaceGroupName = strings[1].Trim();
                        }
                        return;
                    }
                }
            }
            // 2.: Table has a "default workspace" set
            if (table.Properties.IsItem("DefaultWorkspaces"))
            {
                // A single entry in the same Table=Workspace|Group form. Its first
                // TableName.Length + 1 characters are skipped as the prefix.
                var strings = ((string)table.Properties["DefaultWorkspaces"].Value).Split(new string[] { "|" }, StringSplitOptions.None);
                recordLink.WorkspaceName = strings[0].Substring(recordLink.TableName.Length + 1).Trim();
                if (strings.Length > 1)
                {
                    recordLink.WorkspaceGroupName = strings[1].Trim();
                }
                return;
            }
            // 3.: Check if actual table has a "default workspace" set
            if (table.Properties.IsItem("DefaultWorkspace"))
            {
                // A plain workspace name, used only if it isn't blank; a blank value falls through
                // to the workspace search.
                var json2crmWorkspace = (string)table.Properties["DefaultWorkspace"].Value;
                if (!String.IsNullOrWhiteSpace(json2crmWorkspace)) {
                    recordLink.WorkspaceName = json2crmWorkspace.Trim();
                    return;
                }
            }
            // 4.: Try to find a workspace that contains a table with the associated table layout
            this.SetWorkspace(recordLink, table);
        }

        /// <summary>
        /// A cache hit copies the stored name, which is an empty string when an earlier search
        /// found nothing. WorkspaceGroupName is never changed here.
        /// </summary>
        private void SetWorkspace(RecordLink recordLink, Table table)
        {
            if (_tableWorkspaceDictionary.ContainsKey(recordLink.TableName))
            {
                recordLink.WorkspaceName = _tableWorkspaceDictionary[recordLink.TableName];
                return;
            }

            string tableName;
            // HasTableLayout compares table names without regard to case.
            if (this.HasTableLayout(recordLink.TableName))
            {
                tableName = recordLink.TableName;
            }
            else
            {
                // Check if a master table, e.g. CU_Person for CF_Person, has got a table layout.
                // E.g. CU_File has got no table layout, but CP_File. CP_File is a master table of File.
                tableName = this.MasterTableWithTableLayout(table);
                // Null or empty means no table in the primary-master chain has a layout, so an
                // empty name is cached.
                if (string.IsNullOrEmpty(tableName))
                {
                    // There is no master table with a table layout.
                    this._tableWorkspaceDictionary.Add(recordLink.TableName, string.Empty);
                    return;
                }
            }
            // Search in the visible workspaces
            foreach (WorkspaceGroup wsGroup in this._orgData.WorkspaceGroups)
            {
                if (!wsGroup.CanUse)
                {
                    continue;
                }

                foreach (Workspace ws in wsGroup.Workspaces)
                {
                    if (!ws.CanUse)
                    {
                        continue;
                    }
                    if (this.HasWorkspace(tableName, ws.Columns))
                    {
                        recordLink.WorkspaceName = ws.Name;
                        this._tableWorkspaceDictionary.Add(recordLink.TableName, ws.Name);
                        return;
                    }
                }
            }
            // No workspace matched. The empty name is cached, so later links to this table skip
            // the search.
            this._tableWorkspaceDictionary.Add(recordLink.TableName, string.Empty);
        }

        private bool HasTableLayout(string tableName)
        {
            // Searching for all table layouts seems to be faster than
            // checking if each table registered in Json2CrmTables has a table layout.
            foreach (TableLayout tl in this._orgData.TableLayouts)
            {
                // Layouts that have no table are skipped.
                if (tl.Table != null && tl.Table.Name.ToUpper() == tableName.ToUpper())
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Walks the PrimaryMaster chain and returns the nearest master that has a layout, or null
        /// when the chain ends. For A → B → C where only C has a layout, it returns C's name.
        /// </summary>
        private string MasterTableWithTableLayout(Table table)
        {
            if (table.PrimaryMaster == null)
            {
                return null;
            }
            if (this.HasTableLayout(table.PrimaryMaster.Name))
            {
                return table.PrimaryMaster.Name;
            }
            return MasterTableWithTableLayout(table.PrimaryMaster);
        }

        /// <summary>
        /// Walks every column and frame. Table layout frames match by table name regardless of
        /// case, tabs frames are searched recursively, and all other frame types are passed over.
        /// </summary>
        private bool HasWorkspace(string tableName, WorkspaceColumns wsColumns)
        {
            foreach (WorkspaceColumn wsColumn in wsColumns)
            {
                foreach (WorkspaceFrame wsFrame in wsColumn.Frames)
                {
                    switch (wsFrame.Type)
                    {
                        case OrgDataWorkspaceFrameTypesEnum.orgDataWsFrameTableLayout:
                            {
                                if (wsFrame.TableLayout.Table == null || wsFrame.TableLayout.Table.Name.ToUpper() != tableName.ToUpper())
                                {
                                    // Inside the switch, continue moves on to the next frame of
                                    // the enclosing loop.
                                    continue;
                                }

                                return true;
                            }
                        case OrgDataWorkspaceFrameTypesEnum.orgDataWsFrameTabs:
                            {
                                // A tabs frame is searched through its nested columns; without a
                                // match the search goes on with the next frame.
                                if (this.HasWorkspace(tableName, wsFrame.Columns))
                                {
                                    return true;
                                }
                                continue;
                            }
                        default:
                            continue;
                    }
                }
            }
            return false;
        }

        private Interop.Data.Application _orgData;
        /// <summary>
        /// Keyed by the link's table name with the default case-sensitive comparer. An empty value
        /// means no workspace was found. Entries are kept as long as the service lives.
        /// </summary>
        private Dictionary<string, string> _tableWorkspaceDictionary;
    }
}
