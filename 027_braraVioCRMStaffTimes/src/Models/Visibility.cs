/*
 * Holds a name paired with an on/off flag. The constructor sets both, and both stay writable
 * afterwards.
 */
namespace braraVio.CRM.StaffTimes.Models {

    internal class Visibility {

        public string Name { get; set; }

        public bool Value { get; set; }

        public Visibility(string name, bool value) {
            Name = name;
            Value = value;
        }
    }
}
