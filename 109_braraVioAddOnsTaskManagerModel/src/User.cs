using System;
using System.Collections.Generic;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Users are identified by their upper-cased Name alone; FullName and Groups play no part in
    /// equality.
    /// </summary>
    [Serializable]
    public class User : IEquatable<User>
    {
        /// <summary>
        /// Returns an empty user (name, fullname and groups are not set!)
        /// </summary>
        /// <returns></returns>
        public static User EmptyUser()
        {
            // Two empty users compare equal, which is how the specifications detect "no
            // responsible user".
            return new User(string.Empty,string.Empty);
        }

        public User(string name, string fullName)
        {
            // Upper-casing makes names compare case-insensitively; a null name throws here.
            Name = name.ToUpper();

            if (string.IsNullOrEmpty(fullName))
                FullName = Name; //In this case the name may not be empty either!
            else
                FullName = fullName;

            // This constructor starts with an empty list, whereas the three-argument one keeps the
            // given list, null included.
            Groups = new List<Group>();
        }

        /// <summary>
        /// Constructor for the NHibernate implementation
        /// </summary>
        /// <param name="name"></param>
        /// <param name="fullName"></param>
        /// <param name="groups"></param>
        public User(string name, string fullName, IList<Group> groups)
        {
            Name = name.ToUpper();

            if (string.IsNullOrEmpty(fullName))
                FullName = Name; //In this case the name may not be empty either!
            else
                FullName = fullName;

            Groups = groups;
        }

        #region public members

        public string Name { get; private set; }

        public string FullName { get; private set; }

        public string NameFullName
        {
            get
            {
                // Returns null rather than an empty string for an empty user.
                if (!string.IsNullOrEmpty(Name))
                    return Name + " (" + FullName + ")";
                return null;
            }
        }
        public override string ToString()
        {
            return FullName;
        }

        public IList<Group> Groups { get; private set; }
        #endregion

        #region Equals and GetHashCode implementation

        public override bool Equals(object obj)
        {
            var other = obj as User;
            if (other == null) return false;
            return Equals(other);
        }

        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }

        /// <summary>
        /// This is used e. g. at 'Groups.Contains(alarm.Responsible)'.
        /// </summary>
        public bool Equals(User other)
        {
            // Throws if other is null, because a null user is passed straight through to this
            // overload.
            return Name == other.Name; //FullName is NOT a good candidate -> Multiple users of same fullname are possible
        }
        #endregion
    }
}
