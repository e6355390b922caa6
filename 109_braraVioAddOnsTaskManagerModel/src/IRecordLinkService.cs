/*
 * Declares how RecordLink values are created, either empty or from a table name and id, and how
 * they are shown.
 */
namespace braraVio.AddOns.TaskManager.Model
{
    public interface IRecordLinkService
    {
        RecordLink Create();
        RecordLink Create(string tableName, string id);
        void ShowInApplication(RecordLink linkedRecord);
        bool CanShow(string tableName);
    }
}
