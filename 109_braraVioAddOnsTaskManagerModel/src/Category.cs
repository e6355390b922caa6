using System;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// A category may be used within a list of alarms to have a better overview of these alarms.
    /// </summary>
    [Serializable]
    public class Category : IEquatable<Category>
    {
        #region Constructor

        /// <summary>
        /// Constructor for a new Category instance.
        /// </summary>
        /// <param name="name">Name of the category, must be not null or empty (will be trimmed).</param>
        /// <param name="isInList">True if this category is known already, otherwise false.</param>
        /// <param name="isChecked">True if it should be enabled, otherwise false.</param>
        public Category(string name, bool isInList, bool isChecked)
        {
            // The name is stored as given; it is neither trimmed nor checked for null or empty
            // here.
            Name = name;
            IsInList = isInList;
            IsChecked = isChecked;
        }

        /// <summary>
        /// Constructor for a new Category instance.
        /// </summary>
        /// <param name="name">Name of the category, must be not null or empty (will be trimmed).</param>
        /// <param name="isInList">True if this category is known already, otherwise false.</param>
        public Category(string name, bool isInList)
        {
            // IsChecked stays false with this constructor.
            Name = name;
            IsInList = isInList;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the name of the category.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the category was known already.
        /// </summary>
        public bool IsInList { get; private set; }

        /// <summary>
        /// Indicates if the category currently is set as property of an alarm.
        /// </summary>
        public bool IsChecked { get; set; }

        #endregion

        #region ToString

        /// <summary>
        /// Returns a <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
        /// </returns>
        /// <filterpriority>2</filterpriority>
        public override string ToString()
        {
            return Name;
        }

        #region IEquatable<Category> Member

        /// <summary>
        /// Determines if the comapred category is equal to the current one (name is only compared).
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(Category other)
        {
            // Names are compared case-sensitively, while GetCategoryList matches
            // case-insensitively. A null argument throws, and Equals(object) and GetHashCode are
            // not overridden, so hashed collections ignore this comparison.
            return (Name == other.Name);            
        }
        #endregion

        #endregion
    }
}
