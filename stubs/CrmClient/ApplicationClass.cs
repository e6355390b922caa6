// Stand-in for the CRM desktop client's Application coclass. It draws no client window: it keeps
// the state that callers set and read back (the open database, the active table, the commands
// executed) and passes executed commands to the Command handlers that add-ons registered.
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using braraVio.Interop.DbServer;

    public partial class ApplicationClass : Application
    {
        private readonly List<OrgDataCommandEnum> _executedCommands = new List<OrgDataCommandEnum>();
        private readonly List<ApplicationEventsDisp_CommandEventHandler> _commandHandlers = new List<ApplicationEventsDisp_CommandEventHandler>();

        /// <summary>The commands executed through ExecuteCommand, in order.</summary>
        public IReadOnlyList<OrgDataCommandEnum> ExecutedCommands => _executedCommands;

        public Database Database { get; private set; }
        public Table ActiveTable { get; set; }
        public string Version => "CRM client stand-in";
        public int ProcessId => Process.GetCurrentProcess().Id;

        public void OpenDatabase(string bstrFileName, string bstrUserName, string bstrPassword, OrgDbAdminRightsEnum AdminRights = default)
            => UseDatabase(new ServerClass().Open(bstrFileName, bstrUserName, bstrPassword));

        public void UseDatabase(Database pDatabase)
        {
            Database = pDatabase;
            ActiveTable = null;
        }

        public void ShowTable(Table pTable)
        {
            if (Database == null) throw new InvalidOperationException("No database is open.");
            ActiveTable = pTable;
            NotifyActiveTableLayoutChanged();
        }

        public void ExecuteCommand(OrgDataCommandEnum CommandId)
        {
            _executedCommands.Add(CommandId);
            foreach (var handler in _commandHandlers.ToArray())
            {
                handler(CommandId, out bool proceed);
                if (!proceed) break;
            }
        }

        public void Refresh() { }
        public void SetActiveWindow() { }

        public void Quit()
        {
            Database?.Close();
            Database = null;
            ActiveTable = null;
        }

        public void add_Command(ApplicationEventsDisp_CommandEventHandler A_1) => _commandHandlers.Add(A_1);
        public void remove_Command(ApplicationEventsDisp_CommandEventHandler A_1) => _commandHandlers.Remove(A_1);
    }
}
