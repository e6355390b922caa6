/*
 * Names a group of users and gives it value equality by Name alone, so two groups with the same
 * name are equal whatever their Users lists hold. EmptyGroup returns a new instance with an empty
 * name, which Filter treats as no group.
 */
using System;
using System.Collections.Generic;
 
namespace braraVio.AddOns.TaskManager.Model
{
    [Serializable]
    public class Group : IEquatable<Group>
    {
        public static Group EmptyGroup()
        {
            return new Group(string.Empty);
        }
 
        /// <summary>
        /// With this constructor Users stays null.
        /// </summary>
        public Group(string name)
        {
            Name = name;
        }
 
        public Group(string name, IList<User> users)
        {
            Name = name;
            Users = users;
        }
 
        public string Name { get; private set; }
 
        public override string ToString()
        {
            return Name;
        }
 
        public IList<User> Users { get; private set; }

        #region IEquatable<Group> Members

        public override bool Equals(object obj)
        {
            var b = obj as Group;
            if (b == null)
            {
                return false;
            }

            return Equals(b);
        }

        /// <summary>
        /// Hashes Name so that hashing matches Equals. A null Name makes this throw.
        /// </summary>
        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }

        public bool Equals(Group other)
        {
            return other != null && Name == other.Name;
        }

        #endregion
    }
}
