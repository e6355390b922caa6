/*
 * Holds the old and new ExportOptionsInternal values that ControllerBase passes when its Options
 * setter stores a different value.
 */
using System;

namespace braraVio.SqlExport.Engine.Controllers
{
    public class OptionsChangedEventArgs : EventArgs
    {
        #region Properties
        public ExportOptionsInternal NewOptions { get; }

        public ExportOptionsInternal OldOptions { get; }

        #endregion

        #region CTor

        public OptionsChangedEventArgs(ExportOptionsInternal oldOptions, ExportOptionsInternal newOptions)
        {
            NewOptions = newOptions;
            OldOptions = oldOptions;
        }

        #endregion
    }
}
