/*
 * Keeps one search command as a settable property that can be stored and read back later.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.Services.Filing
{
    internal sealed class SearchMemory : ISearchMemory
    {
        #region Properties

        /// <summary>
        /// Null until first assigned; each assignment replaces the previous command.
        /// </summary>
        public ICommand LastSearchCommand { get; set; }

        #endregion
    }
}
