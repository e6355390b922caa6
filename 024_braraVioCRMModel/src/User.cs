/*
 * Represents a user by name and full name. Display text prefers the full name, while equality and
 * hashing use only Name.
 */
namespace braraVio.CRM.Model
{
    public class User
    {
        public string Name { get; private set; }
        public string FullName { get; private set; }

        public User(string name, string fullName)
        {
            this.Name = name;
            this.FullName = fullName;
        }

        public override string ToString()
        {
            // A null or empty FullName falls back to Name, so ("u1", "") shows "u1".
            if (!string.IsNullOrEmpty(this.FullName))
            {
                return this.FullName;
            }
            return this.Name;
        }

        /// <summary>
        /// The hash is derived from Name, as Equals compares Name, so two equal users land in
        /// the same hash bucket.
        /// </summary>
        public override int GetHashCode()
        {
            return this.Name == null ? 0 : this.Name.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            // Any non-User, including null, is unequal. Names are compared ordinally and
            // case-sensitively, so two users with null names are equal.
            var other = obj as User;
            if (other == null)
            {
                return false;
            }
            return this.Equals(other);
        }

        private bool Equals(User other)
        {
            if (this.Name != other.Name)
            {
                return false;
            }
            return true;
        }
    }
}
