/*
 * Names an activity type and carries a selection flag that every new instance starts with set to
 * true.
 */
namespace braraVio.CRM.Model
{
    public class ActivityType
    {
        public string Name { get; private set; }
        public bool IsSelected { get; set; }

        public ActivityType(string name)
        {
            this.Name = name;
            this.IsSelected = true;
        }
    }
}
