// Stand-in for ADODB's enumerations (ActiveX Data Objects interop): the members that the SQL export
// engine names, with ADO's values.
namespace ADODB
{
    public enum ObjectStateEnum
    {
        adStateClosed = 0,
        adStateOpen = 1,
        adStateConnecting = 2,
        adStateExecuting = 4,
        adStateFetching = 8
    }

    public enum ExecuteOptionEnum
    {
        adOptionUnspecified = -1,
        adExecuteNoRecords = 0x80
    }

    public enum CommandTypeEnum
    {
        adCmdText = 1,
        adCmdTable = 2
    }

    public enum CursorTypeEnum
    {
        adOpenForwardOnly = 0,
        adOpenStatic = 3
    }

    public enum LockTypeEnum
    {
        adLockReadOnly = 1,
        adLockBatchOptimistic = 4
    }

    public enum AffectEnum
    {
        adAffectAll = 3
    }

    public enum SchemaEnum
    {
        adSchemaCatalogs = 1,
        adSchemaTables = 20
    }

    public enum StringFormatEnum
    {
        adClipString = 2
    }
}
