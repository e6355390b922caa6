namespace braraVio.CRM.StaffTimes.Models {

    /// <summary>
    /// An employee as dbo.ufnStaffTimes_Employees lists it; the selector shows FullName and passes
    /// Id to the report functions.
    /// </summary>
    internal class Employee {

        public string Id { get; private set; }

        public string FirstName { get; set; }

        public string LastName { get; set; }

        public bool IsRetired { get; set; }

        /// <summary>
        /// "Last name, first name", or the one of them that is there.
        /// </summary>
        public string FullName => string.Join(", ", new[] { LastName, FirstName }).Trim(',', ' ');

        public Employee(string id) {
            Id = id;
        }
    }
}
