using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results
{
    /// <summary>
    /// The state of one filed item, reported to its observer.
    /// </summary>
    public interface IArchivingStateChangedArgs
    {
        ArchivingState State { get; set; }
        IList<IOrgErrorsAndWarnings> ErrorsAndWarnings { get; set; }
        string AssignedRecordOid { get; set; }
        string DestinationTable { get; set; }
    }
}
