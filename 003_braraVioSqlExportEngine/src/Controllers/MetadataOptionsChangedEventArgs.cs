/*
 * Carries the previous and the new MetadataExportOptions when ControllerBase's MetadataOptions
 * setter stores a value that differs from the current one.
 */
using System;
using MetadataExportOptions = braraVio.SqlExport.Engine.ComponentModel.MetadataExportOptions;

namespace braraVio.SqlExport.Engine.Controllers
{
    public class MetadataOptionsChangedEventArgs : EventArgs
    {
        #region Properties

        public MetadataExportOptions NewOptions { get; }

        public MetadataExportOptions OldOptions { get; }

        #endregion

        #region CTor

        public MetadataOptionsChangedEventArgs(MetadataExportOptions oldOptions, MetadataExportOptions newOptions)
        {
            NewOptions = newOptions;
            OldOptions = oldOptions;
        }

        #endregion
    }
}
