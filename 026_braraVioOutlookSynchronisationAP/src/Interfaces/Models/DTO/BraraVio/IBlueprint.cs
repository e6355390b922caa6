using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio
{
    /// <summary>
    /// Where a filing writes: the table, the record and the cursor position.
    /// </summary>
    public interface IBlueprint<Tsc, Tic>
        where Tsc : class
        where Tic : class
    {
        CursorPosition Position { get; set; }
        string RecordOid { get; set; }
        ITableInfo<Tsc, Tic> Table { get; set; }
    }
}
