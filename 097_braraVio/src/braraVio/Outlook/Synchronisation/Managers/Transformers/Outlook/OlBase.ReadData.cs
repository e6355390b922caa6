using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Managers.Transformers.Outlook
{
    internal abstract partial class OlBase
    {
        /// <summary>
        /// The folder read that the rows come from: its folder, its mapping and its key.
        /// </summary>
        public IOlRead OlReadData { get; set; }
    }
}
