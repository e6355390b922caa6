/*
 * Carries a document's status change to event handlers. The object id is fixed at construction,
 * while the new and old status and the done and total counts stay settable afterwards.
 */
using System;

namespace braraVio.Data.Contracts.ComponentModel
{
    public class DocumentStatusChangedEventArgs : EventArgs
    {
        public int CountDone { get; set; }
        public int CountTotal { get; set; }
        public Guid DocumentObjectId { get; }
        public DocumentStatus NewStatus { get; set; }
        public DocumentStatus OldStatus { get; set; }
        
        /// <summary>
        /// Leaves both statuses at the enum's default value until they are set.
        /// </summary>
        public DocumentStatusChangedEventArgs(Guid documentObjectId) {
            DocumentObjectId = documentObjectId;
        }
        public DocumentStatusChangedEventArgs(Guid documentObjectId, DocumentStatus newStatus, DocumentStatus oldStatus) {
            DocumentObjectId = documentObjectId;
            NewStatus = newStatus;
            OldStatus = oldStatus;
        }
    }
}
