/*
 * Represents a month by a number fixed at construction, with a name that can be assigned later.
 */
namespace braraVio.CRM.StaffTimes.Models {
    
    internal class WorkingMonth {
        
        public int Number { get; private set; }
        
        public string Name { get; set; }
        
        public WorkingMonth(int number) {
            Number = number;
        }
    }
}
