using System;
using System.Diagnostics.CodeAnalysis;

namespace braraVio.Web.Data
{
    /// <summary>
    ///     Class WebSessionEventArgs.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class WebSessionEventArgs : EventArgs
    {
        /// <summary>
        ///     Gets or sets the new state.
        /// </summary>
        /// <value>The new state.</value>
        public Web.ComponentModel.WebSessionState NewState { get; set; }

        /// <summary>
        ///     Gets or sets the old state.
        /// </summary>
        /// <value>The old state.</value>
        public Web.ComponentModel.WebSessionState OldState { get; set; }
    }
}
