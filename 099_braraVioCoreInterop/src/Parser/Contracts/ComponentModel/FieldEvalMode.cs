using braraVio.Interop.DbServer;

namespace braraVio.Core.Parser.Contracts.ComponentModel
{
    /// <summary>How a request reads the fields that it names (the server's OrgDbFieldEvalModesEnum).</summary>
    public enum FieldEvalMode
    {
        None = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ
    }
}
