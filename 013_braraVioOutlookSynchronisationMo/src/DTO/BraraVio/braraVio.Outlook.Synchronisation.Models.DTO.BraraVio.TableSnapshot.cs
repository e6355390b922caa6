using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Models.DTO.BraraVio
{
    /// <inheritdoc />
    internal class TableSnapshot : ITableSnapshot
    {
        /// <inheritdoc />
        public string Name { get; set; }

        /// <inheritdoc />
        public bool CanWrite { get; set; }

        /// <inheritdoc />
        public string DisplayName { get; set; }

        /// <inheritdoc />
        public Table PrimaryMaster { get; set; }

        /// <inheritdoc />
        public Dictionary<string, object> Properties { get; set; }
    }
}
