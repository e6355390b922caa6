using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Cruds
{
    using System;
    using API.Interfaces.Models.DTO.BraraVio;

    /// <summary>
    /// The org read.
    /// </summary>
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
