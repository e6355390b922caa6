/*
 * Brings the braraVio Data main window to the front and shows a table in a suitable workspace. The
 * window is found by caption through user32 FindWindow, and its placement decides between
 * maximizing and restoring before it is activated. ShowTable first walks up the PrimaryMaster
 * chain to a readable table that has a layout. It then tries stored workspace defaults in a fixed
 * order: the current user's settings, the active workspace group, the active table layout, and
 * finally the table's own property. Each Try method may switch the active workspace group as a
 * side effect, so later steps read state left by earlier ones.
 */
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using System;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgApplication
    {
        /// <summary>
        /// Win32 ShowWindow command values; SetActiveWindow chooses between SW_MAXIMIZE and
        /// SW_RESTORE, and SW_SHOWMAXIMIZED is the ShowCmd value read back for a maximized window.
        /// </summary>
        private const uint SW_HIDE = 0;
        private const uint SW_SHOWNORMAL = 1;
        private const uint SW_NORMAL = 1;
        private const uint SW_SHOWMINIMIZED = 2;
        private const uint SW_SHOWMAXIMIZED = 3;
        private const uint SW_MAXIMIZE = 3;
        private const uint SW_SHOWNOACTIVATE = 4;
        private const uint SW_SHOW = 5;
        private const uint SW_MINIMIZE = 6;
        private const uint SW_SHOWMINNOACTIVE = 7;
        private const uint SW_SHOWNA = 8;
        private const uint SW_RESTORE = 9;

        /// <summary>
        /// Managed counterpart of the Win32 WINDOWPLACEMENT structure; sequential layout keeps the
        /// field order the native call writes into, and only ShowCmd is read afterwards.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct WINDOWPLACEMENT
        {
            public int Length;
            public int Flags;
            public int ShowCmd;
            public Point PtMinPosition;
            public Point PtMaxPosition;
            public Rectangle RcNormalPosition;
        }

        [DllImport("user32.dll")]
        private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

        [DllImport("user32.dll")]
        private static extern IntPtr ShowWindow(IntPtr handle, uint nCmdShow);

        [DllImport("user32.dll", SetLastError = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool GetWindowPlacement(IntPtr hWnd, out WINDOWPLACEMENT lpwndpl);


        [DllImport("user32.dll", SetLastError = true)]
        private static extern IntPtr SetActiveWindow(IntPtr hwnd);

        /// <summary>
        /// Maximizes the window again when its placement reports maximized, otherwise restores it,
        /// and then makes it the active window.
        /// </summary>
        public static void SetActiveWindow(this Application application)
        {
            var orgDataWindowHandle = GetWindowHandle(application);

            bool wasWindowMaximized = GetIsWindowMaximized(orgDataWindowHandle);

            ShowWindow(orgDataWindowHandle, wasWindowMaximized ? SW_MAXIMIZE : SW_RESTORE);
            // Binds to the user32 import rather than this extension method, because the argument
            // is an IntPtr.
            SetActiveWindow(orgDataWindowHandle);
        }

        private static bool GetIsWindowMaximized(IntPtr handle)
        {
            WINDOWPLACEMENT placement = new WINDOWPLACEMENT();
            // GetWindowPlacement expects the structure size in Length before the call.
            placement.Length = Marshal.SizeOf(placement);
            _ = GetWindowPlacement(handle, out placement);

            // Only ShowCmd 3 counts as maximized; every other value, minimized included, leads the
            // caller to restore.
            return placement.ShowCmd == SW_SHOWMAXIMIZED;
        }

        /// <summary>
        /// Looks the window up by exact caption, first as the database display name without version
        /// followed by " - braraVio Data", then with " - " and the application version appended.
        /// Returns IntPtr.Zero when neither caption matches, since FindWindow yields a null handle
        /// on no match.
        /// </summary>
        public static IntPtr GetWindowHandle(this Application application)
        {
            string caption = $"{application.Database.get_DisplayName(OrgDbDisplayNameEnum.OrgDbDisplayNameWithoutVersion)} - braraVio Data";
            IntPtr orgDataWindowHandle = FindWindow(null, caption);

            if (orgDataWindowHandle != IntPtr.Zero)
            {
                return orgDataWindowHandle;
            }

            //Try with the version
            caption = $"{application.Database.get_DisplayName(OrgDbDisplayNameEnum.OrgDbDisplayNameWithoutVersion)} - braraVio Data - {application.Version}";

            orgDataWindowHandle = FindWindow(null, caption);
            return orgDataWindowHandle;
        }

        /// <summary>
        /// A workspace from one of the first three sources is activated, but the search stops there
        /// only when the table sits in one of its content frames. Otherwise the next source is
        /// tried while that workspace stays active. The fourth source is accepted without a
        /// visibility check, and when none applies the table is activated in whatever workspace is
        /// current.
        /// </summary>
        public static void ShowTable(this Application application, Table table)
        {
            Table primaryTable = table;
            // Climbs from the table through PrimaryMaster until some table has a table layout, so
            // a detail table without its own layout falls back to its master. Reaching a table
            // with no master ends the method without showing anything.
            while (!TryFindLayout(application, primaryTable, out TableLayout tableLayout))
            {
                primaryTable = primaryTable.PrimaryMaster;

                if (primaryTable is null)
                    return;
            }

            // Readability is checked on the table that owns the layout, which may be a master of
            // the requested table.
            if (!primaryTable.CanRead)
                return;

            //UserDefaultWorkspace 1st
            if (TryGetUserDefaultWorkspace(application, table, out Workspace workspace))
            {
                application.Workspaces.ActiveWorkspace = workspace;
                if (IsVisibleInLayout(application, table, workspace))
                {
                    application.ActiveTable = table;
                    return;
                }
            }

            //SourceWorkspaceGroup 2nd
            if (TryGetSourceWorkspaceGroupDefaultWorkspace(application, table, out workspace))
            {
                application.Workspaces.ActiveWorkspace = workspace;
                if (IsVisibleInLayout(application, table, workspace))
                {
                    application.ActiveTable = table;
                    return;
                }
            }

            //SourceTableLayout 3rd
            if (TryGetSourceTableLayoutDefaultWorkspace(application, table, out workspace))
            {
                application.Workspaces.ActiveWorkspace = workspace;
                if (IsVisibleInLayout(application, table, workspace))
                {
                    application.ActiveTable = table;
                    return;
                }
            }

            //TargetTable 4th
            if (TryGetTargetTableDefaultWorkspace(application, table, out workspace))
            {
                application.Workspaces.ActiveWorkspace = workspace;
                // The visibility result is ignored, so the table's own default workspace is kept
                // even when no content frame shows the table.
                _ = IsVisibleInLayout(application, table, workspace);
                application.ActiveTable = table;
                return;
            }

            //last resort
            application.ActiveTable = table;
        }
        /// <summary>
        /// Depth-first search over all columns and frames. A content frame matches when its
        /// layout's table has the same Name, and a frame of workspace type is searched recursively
        /// through the WorkspaceFrame overload. Returns false for a workspace with no columns or
        /// frames.
        /// </summary>
        public static bool IsVisibleInLayout(Application application, Table table, Workspace workspace)
        {
            foreach (WorkspaceColumn column in workspace.Columns)
            {
                foreach (WorkspaceFrame frame in column.Frames)
                {
                    if (frame.Type == OrgDataWorkspaceFrameTypesEnum.OrgDataWorkspaceFrameTypeContent && frame.TableLayout.Table is not null && frame.TableLayout.Table.Name == table.Name)
                    {
                        return true;
                    }
                    if (frame.Type == OrgDataWorkspaceFrameTypesEnum.OrgDataWorkspaceFrameTypeWorkspace && IsVisibleInLayout(application, table, frame))
                    {
                        return true;
                    }

                }
            }
            return false;
        }
        /// <summary>
        /// Same search for a nested workspace frame, recursing into its own workspace frames;
        /// tables are compared by name only.
        /// </summary>
        public static bool IsVisibleInLayout(Application application, Table table, WorkspaceFrame workspace)
        {
            foreach (WorkspaceColumn column in workspace.Columns)
            {
                foreach (WorkspaceFrame frame in column.Frames)
                {
                    if (frame.Type == OrgDataWorkspaceFrameTypesEnum.OrgDataWorkspaceFrameTypeContent && frame.TableLayout.Table is not null && frame.TableLayout.Table.Name == table.Name)
                    {
                        return true;
                    }
                    if (frame.Type == OrgDataWorkspaceFrameTypesEnum.OrgDataWorkspaceFrameTypeWorkspace && IsVisibleInLayout(application, table, frame))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Reads the current user's private "DefaultWorkspaces" text: newline-separated entries of
        /// the form TableName=Workspace|Group. The first entry starting with the table name and "="
        /// wins. The workspace must exist and be usable, and any non-blank group is activated
        /// before returning.
        /// </summary>
        public static bool TryGetUserDefaultWorkspace(this Application application, Table table, out Workspace workspace)
        {
            Database database = table.Parent.Parent;
            string workspaceName = string.Empty;
            string workspaceGroupName = string.Empty;
            if (database.Users.CurrentUser.PrivateProperties.IsItem("DefaultWorkspaces"))
            {
                string[] allDefaultWorkspaceSettings = ((string)database.Users.CurrentUser.PrivateProperties["DefaultWorkspaces"].Value).Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string item in allDefaultWorkspaceSettings)  //Name  |  ID
                {
                    if (item.StartsWith(table.Name + "="))
                    {
                        string[] tableSettings = item.Split(new char[] { '|' });

                        // count is the length of the text after "TableName=". Example: for table
                        // Contacts and entry "Contacts=Sales|Main", part 0 is "Contacts=Sales" (14
                        // chars), so count is 14 − 8 − 1 = 5, giving workspace "Sales" and group
                        // "Main".
                        int count = tableSettings[0].Length - table.Name.Length - 1;
                        workspaceName = tableSettings[0].Substring(tableSettings[0].Length - count, count).Trim();

                        if (tableSettings.Length <= 1)
                        {
                            break;
                        }
                        workspaceGroupName = tableSettings[1].Trim();
                        break;
                    }
                }
            }

            // The group switch happens here, before the caller tests visibility, so it persists
            // even when ShowTable moves on to the next source.
            if (application.Workspaces.IsItem(workspaceName) && application.Workspaces[workspaceName].CanUse)
            {
                if (!string.IsNullOrWhiteSpace(workspaceGroupName))
                {
                    application.ActivateWorkspaceGroup(workspaceGroupName);
                }
                workspace = application.Workspaces[workspaceName];
                return true;
            }

            workspace = null;
            return false;
        }


        /// <summary>
        /// Same parsing and acceptance rules as TryGetUserDefaultWorkspace, but the
        /// "DefaultWorkspaces" text comes from the application's active table layout.
        /// </summary>
        public static bool TryGetSourceTableLayoutDefaultWorkspace(this Application application, Table table, out Workspace workspace)
        {
            string workspaceName = string.Empty;
            string workspaceGroupName = string.Empty;
            global::braraVio.Interop.Data.Properties properties = application.ActiveTableLayout.Properties;
            if (properties.IsItem("DefaultWorkspaces"))
            {
                string[] allDefaultWorkspaceSettings = ((string)properties["DefaultWorkspaces"].Value).Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string item in allDefaultWorkspaceSettings)  //Name  |  ID
                {
                    if (item.StartsWith(table.Name + "="))
                    {
                        string[] tableSettings = item.Split(new char[] { '|' });

                        int count = tableSettings[0].Length - table.Name.Length - 1;
                        workspaceName = tableSettings[0].Substring(tableSettings[0].Length - count, count).Trim();

                        if (tableSettings.Length <= 1)
                        {
                            break;
                        }
                        workspaceGroupName = tableSettings[1].Trim();
                        break;
                    }
                }
            }

            if (application.Workspaces.IsItem(workspaceName) && application.Workspaces[workspaceName].CanUse)
            {
                if (!string.IsNullOrWhiteSpace(workspaceGroupName))
                {
                    application.ActivateWorkspaceGroup(workspaceGroupName);
                }
                workspace = application.Workspaces[workspaceName];
                return true;
            }

            workspace = null;
            return false;
        }

        /// <summary>
        /// Same parsing and acceptance rules, with the "DefaultWorkspaces" text taken from the
        /// currently active workspace group.
        /// </summary>
        public static bool TryGetSourceWorkspaceGroupDefaultWorkspace(this Application application, Table table, out Workspace workspace)
        {
            string workspaceName = string.Empty;
            string workspaceGroupName = string.Empty;
            global::braraVio.Interop.Data.Properties properties = application.WorkspaceGroups.ActiveWorkspaceGroup.Properties;
            if (properties.IsItem("DefaultWorkspaces"))
            {
                string[] allDefaultWorkspaceSettings = ((string)properties["DefaultWorkspaces"].Value).Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string item in allDefaultWorkspaceSettings)  //Name  |  ID
                {
                    if (item.StartsWith(table.Name + "="))
                    {
                        string[] tableSettings = item.Split(new char[] { '|' });

                        int count = tableSettings[0].Length - table.Name.Length - 1;
                        workspaceName = tableSettings[0].Substring(tableSettings[0].Length - count, count).Trim();

                        if (tableSettings.Length <= 1)
                        {
                            break;
                        }
                        workspaceGroupName = tableSettings[1].Trim();
                        break;
                    }
                }
            }

            if (application.Workspaces.IsItem(workspaceName) && application.Workspaces[workspaceName].CanUse)
            {
                if (!string.IsNullOrWhiteSpace(workspaceGroupName))
                {
                    application.ActivateWorkspaceGroup(workspaceGroupName);
                }
                workspace = application.Workspaces[workspaceName];
                return true;
            }

            workspace = null;
            return false;
        }

        /// <summary>
        /// Reads the table's own "DefaultWorkspace" property, which holds a single Workspace|Group
        /// value instead of a per-table list. Parts are used untrimmed, parts after the second are
        /// ignored, and the group is activated only once the workspace is accepted.
        /// </summary>
        public static bool TryGetTargetTableDefaultWorkspace(this Application application, Table table, out Workspace workspace)
        {
            global::braraVio.Interop.DbServer.Properties properties = table.Properties;
            if (properties.IsItem("DefaultWorkspace"))
            {
                //Format: Workspace|Workspacegroup
                string[] defaultWorkspaceSettings = ((string)properties["DefaultWorkspace"].Value).Split(new char[] { '|' });
                // Split always yields at least one element, so this is the text before the first
                // "|".
                string name = defaultWorkspaceSettings.FirstOrDefault();
                if (application.Workspaces.IsItem(name) && application.Workspaces[name].CanUse)
                {
                    workspace = application.Workspaces[name];
                    if (defaultWorkspaceSettings.Length > 1)
                    {
                        string workspaceGroupName = defaultWorkspaceSettings.ElementAt(1);
                        application.ActivateWorkspaceGroup(workspaceGroupName);
                    }

                    return true;
                }
            }

            workspace = null;
            return false;
        }

        /// <summary>
        /// Switches the active group only when a group of that name exists and can be used;
        /// otherwise the current group stays unchanged and no error is raised.
        /// </summary>
        public static void ActivateWorkspaceGroup(this Application application, string groupName)
        {
            if (application.WorkspaceGroups.IsItem(groupName))
            {
                WorkspaceGroup workspaceGroup = application.WorkspaceGroups[groupName];
                if (workspaceGroup.CanUse)
                {
                    application.WorkspaceGroups.ActiveWorkspaceGroup = workspaceGroup;
                }
            }
        }

        /// <summary>
        /// Returns the first layout whose table has the same Name as the given one, skipping null
        /// layouts and layouts without a table.
        /// </summary>
        public static bool TryFindLayout(this Application application, Table table, out TableLayout layout)
        {
            foreach (TableLayout tableLayout in application.TableLayouts)
            {
                if (tableLayout is not null && tableLayout.Table is not null && tableLayout.Table.Name == table.Name)
                {
                    layout = tableLayout;
                    return true;
                }
            }

            layout = null;
            return false;
        }
    }
}
