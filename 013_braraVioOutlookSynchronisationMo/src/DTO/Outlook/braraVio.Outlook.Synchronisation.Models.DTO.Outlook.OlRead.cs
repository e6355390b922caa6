using System;
using System.Collections.Generic;
using OlInterop = Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

// ReSharper disable once CheckNamespace
namespace braraVio.Outlook.Synchronisation.Models.DTO.Outlook
{
    /// <inheritdoc />
    internal class OlRead : IOlRead
    {
        /// <inheritdoc />
        public KeyValuePair<string, string[,]> FieldMappingsPair { get; set; }

        /// <inheritdoc />
        public object TableContents { get; set; }

        /// <inheritdoc />
        public OlInterop.Folder TargetFolder { get; set; }

        /// <inheritdoc />
        public Action<OlInterop.Table, string[,]> AddColumns { get; set; }

        /// <inheritdoc />
        public object Filter { get; set; }
    }
}
