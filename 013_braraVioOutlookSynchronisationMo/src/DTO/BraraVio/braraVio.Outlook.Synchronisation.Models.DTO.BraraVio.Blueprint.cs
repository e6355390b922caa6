using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using Serialization = braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

// ReSharper disable once CheckNamespace
namespace braraVio.Outlook.Synchronisation.Models.DTO.BraraVio
{
    /// <inheritdoc />
    internal sealed class Blueprint : IBlueprint<Serialization.SearchConfiguration, Serialization.ImportConfiguration>
    {
        /// <inheritdoc />
        public CursorPosition Position { get; set; }

        /// <inheritdoc />
        public string RecordOid { get; set; }

        /// <inheritdoc />
        public ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration> Table { get; set; }
    }
}
