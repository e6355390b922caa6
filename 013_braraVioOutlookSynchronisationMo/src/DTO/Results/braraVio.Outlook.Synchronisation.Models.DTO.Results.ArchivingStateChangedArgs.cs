using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Results
{
    /// <inheritdoc />
    internal sealed class ArchivingStateChangedArgs : IArchivingStateChangedArgs
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="ArchivingStateChangedArgs" /> class.
        /// </summary>
        public ArchivingStateChangedArgs() => ErrorsAndWarnings = new List<IOrgErrorsAndWarnings>();

        /// <inheritdoc />
        public ArchivingState State { get; set; }

        /// <inheritdoc />
        public IList<IOrgErrorsAndWarnings> ErrorsAndWarnings { get; set; }

        /// <inheritdoc />
        public string AssignedRecordOid { get; set; }

        /// <inheritdoc />
        public string DestinationTable { get; set; }
    }
}
