// Stand-in for ADODB's Command (ActiveX Data Objects interop; Mono has no OLE DB): runs its command
// text on its active connection (an open Connection, or an OLE DB connection string that is opened
// for the command) through the Connection stand-in and hands back the rows as a Recordset.
namespace ADODB
{
    public class Command
    {
        public object ActiveConnection { get; set; }

        public string CommandText { get; set; }

        public Recordset Execute()
        {
            var connection = ActiveConnection as Connection;
            if (connection == null)
            {
                connection = new Connection();
                connection.Open((string)ActiveConnection);
            }
            return connection.Execute(CommandText, out _);
        }
    }
}
