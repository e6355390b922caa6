using System;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Used when creating an alarm
    /// </summary>
    public class TaskTemplate
    {
        /// <summary>
        /// Responsible and ResponsibleGroup exclude each other: setting a named one of them resets
        /// the other to its empty value.
        /// </summary>
        private User _responsible;
        private Group _responsibleGroup;

        /// <summary>
        /// Default constructor
        /// </summary>
        public TaskTemplate()
        {
            // Set the user first; the group setter then sees a non-null Responsible, but the empty
            // group has no name, so neither setter resets the other.
            Responsible = User.EmptyUser();
            ResponsibleGroup = Group.EmptyGroup();
        }

        #region public members

        public string Name { get; set; }
        public string Subject { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public Importance Importance { get; set; }
       
        public string ResponsibleMemberName { get; set; }       

        public int StartFromToday { get; set; }

        /// <summary>
        /// Values of StartFromToday with a name: none starts the task today.
        /// </summary>
        public enum Today
        {
            none = 0
        }

        public int Duration { get; set; }
        public bool Remind { get; set; }
        public int RemindBeforeEnd { get; set; }
        public DateTime RemindTime { get; set; }

        /// <summary>
        /// Gets or sets a user. This value cannot be null
        /// </summary>
        public User Responsible
        {
            get
            {
                return _responsible;
            }

            /*REMARKS: 
              a) In any case set a new User, if the 'user' property is set!
              b) The Group must be set, although its value is null!*/
            set
            {
                // Null is refused so that readers can always call members on Responsible without a
                // check.
                if (value == null) throw new ArgumentNullException(nameof(value));

                // The same instance is ignored, so assigning it again leaves ResponsibleMemberName
                // untouched.
                if (!ReferenceEquals(_responsible, value))
                {
                    //If this property is set, make sure the ResponsibleGroup is set too
                    if (ResponsibleGroup != null && !string.IsNullOrEmpty(value.Name))
                    {
                        ResponsibleGroup = Group.EmptyGroup();
                        // The display name follows whichever side was set last, the user's full
                        // name here.
                        ResponsibleMemberName = value.FullName;
                    }

                    _responsible = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a group. This value cannot be null
        /// </summary>
        public Group ResponsibleGroup
        {
            get
            {
                return _responsibleGroup;
            }

            /*REMARKS: 
              a) In any case set a new User, if the 'user' property is set!
              b) The Group must be set, although its value is null!*/
            set
            {
                // Null is refused for the same reason as Responsible.
                if (value == null) throw new ArgumentNullException(nameof(value));

                if (!ReferenceEquals(_responsibleGroup, value))
                {
                    //If this property is set, make sure the Responsible is set too
                    if (Responsible != null && !string.IsNullOrEmpty(value.Name))
                    {
                        Responsible = User.EmptyUser();
                        ResponsibleMemberName = value.Name;
                    }

                    _responsibleGroup = value;
                }
            }
        }

        public override string ToString()
        {
            return Name;
        } 
        #endregion       
    }
}
