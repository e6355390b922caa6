using System;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;

namespace braraVio.Outlook.Synchronisation.Models.DTO.BraraVio
{
    /// <inheritdoc />
    internal class OrgRead : IOrgRead
    {
        /// <inheritdoc />
        public Table Table { get; set; }

        /// <inheritdoc />
        public Array Fields { get; set; }

        /// <inheritdoc />
        public int Count { get; set; }

        /// <inheritdoc />
        public OrgDbGetValuesEnum Options { get; set; }

        /// <inheritdoc />
        public object Filter { get; set; }
    }
}
