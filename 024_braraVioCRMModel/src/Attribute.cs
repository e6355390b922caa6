/*
 * Holds a name/value pair with an optional parent id, and none of the three can change after
 * construction.
 */
namespace braraVio.CRM.Model
{
    public class Attribute
    {
        public string ParentId { get; private set; }
        public string Name { get; private set; }
        public string Value { get; private set; }

        public Attribute(string name, string value)
        {
            this.Name = name;
            this.Value = value;
        }

        /// <summary>
        /// The two-argument constructor leaves ParentId null; only this one sets it.
        /// </summary>
        public Attribute(string name, string value, string parentId)
        {
            this.Name = name;
            this.Value = value;
            this.ParentId = parentId;
        }
    }
}
