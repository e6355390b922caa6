/*
 * Declares steps for assembling a query from conditions on responsible user or group, status,
 * category, reminder and days.
 */
namespace braraVio.AddOns.TaskManager.Model
{
    public interface IQueryBuilder
    {
        void AddAnd();
        void AddResponsibleEquals(User user);
        void AddResponsibleEquals(Group group);
        void AddStatusEquals(Status status);
        void AddCategoryEquals(string categories);
        void AddRemindEquals(bool remind);
        void AddDaysNotExceeded(int days);
    }
}
