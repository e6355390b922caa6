using System;
using System.Collections.Generic;
using System.ComponentModel;
using braraVio.CRM.Model;

namespace braraVio.CRM.Attributes.DataModel
{
    /// <summary>
    /// Represents an object that stores attribute value information.
    /// </summary>
    public class AttributeValue : INotifyPropertyChanged
    {
        private bool _isNew;
        private bool _isNewInSet;
        private bool _isDirty;
        private bool _removeRequired;
        private DateTime? _validFrom;
        private DateTime? _validTo;
        private string _memo;
        private bool _createLinkedProcess;
        private User _workflowResponsible;
        private bool _isInList;

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeValue"/> class.
        /// </summary>
        /// <param name="name">Attribute value name.</param>
        /// <param name="id">Attribute value database ID.</param>
        /// <param name="memo">Personal memo.</param>
        /// <param name="validFrom">The valid from date.</param>
        /// <param name="validTo">The valid to date.</param>
        /// <param name="attribute">The <see cref="DataModel.Attribute"/> to which this attribute value belongs.</param>
        /// <param name="process">The <see cref="Process"/> to which this attribute belongs.</param>
        /// <param name="workflowId">The workflow identifier.</param>
        /// <param name="workflowName">The workflow Name.</param>
        /// <param name="position">Position in list of this attribute value.</param>
        /// <param name="oid">Attribute value unique OID.</param>
        public AttributeValue(string name, string id, string memo, DateTime? validFrom, DateTime? validTo, DataModel.Attribute attribute,
            string process, string workflowId, string workflowName, int position, string oid)
        {
            // A fresh Guid per instance lets two values with the same name in different groups
            // stay distinct. Equals depends on it.
            Uid = Guid.NewGuid();
            Name = name;
            // Stored as text in the current culture's short date format, so the string differs by
            // locale.
            DateValue = DateTime.Now.ToShortDateString();
            // These setters go through OnPropertyChanged and mark the value dirty. That is why
            // IsDirty is reset at the end.
            ValidFrom = validFrom;
            ValidTo = validTo;
            Memo = memo;
            Id = id;
            Oid = oid;

            // Must be set before HasProcessOrWorkflow below, which reads Attribute and
            // Attribute.Group and would throw on null.
            Attribute = attribute;

            Process = process;
            WorkflowId = workflowId;
            WorkflowName = workflowName;
            // The value's own Process wins over WorkflowName. For example, Process "" and
            // WorkflowName "Onboarding" gives "Onboarding", and Process "Call" gives "Call".
            ProcessOrWorkflowName = !string.IsNullOrEmpty(Process) ? Process : WorkflowName;

            Position = position;

            // IsAdded is still false here because nothing has set it, so both flags equal
            // HasProcessOrWorkflow alone.
            HasLinkedProcess = HasProcessOrWorkflow() && !IsAdded;
            CreateLinkedProcess = HasProcessOrWorkflow() && !IsAdded;
            // Clears the dirty flag raised by the setters above, so a freshly loaded value starts
            // clean. It must stay after every notifying assignment.
            IsDirty = false;
            // ValueType is a plain auto-property. Setting it here does not mark the value dirty.
            ValueType = ValueTypeEnum.Regular;
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeValue"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="id">The identifier.</param>
        /// <param name="memo">The memo.</param>
        /// <param name="validFrom">The valid from.</param>
        /// <param name="validTo">The valid to.</param>
        /// <param name="attribute">The attribute.</param>
        /// <param name="process">The process.</param>
        /// <param name="workflowId">The workflow identifier.</param>
        /// <param name="workflowName">The workflow Name.</param>
        /// <param name="position">The position.</param>
        /// <param name="oid">The oid.</param>
        /// <param name="workflowResponsible">The workflow responsible.</param>
        /// <param name="workflowResponsibleList">List of workflow responsibles.</param>
        public AttributeValue(string name, string id, string memo, DateTime? validFrom, DateTime? validTo, DataModel.Attribute attribute,
            string process, string workflowId, string workflowName, int position, string oid, User workflowResponsible, IList<User> workflowResponsibleList)
            : this(name, id, memo, validFrom, validTo, attribute, process, workflowId, workflowName, position, oid)
        {
            // WorkflowResponsible is excluded from dirty marking, so setting it here keeps the
            // value clean.
            WorkflowResponsible = workflowResponsible;
            WorkflowResponsibleList = workflowResponsibleList;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeValue"/> class.
        /// It is necessary to create empty attribute value for adding new attribute to database.
        /// </summary>
        /// <param name="attribute">The <see cref="DataModel.Attribute"/> to which this attribute value belongs.</param>
        public AttributeValue(DataModel.Attribute attribute)
        {
            // Only Uid and Attribute are set. Every flag is false, dates and strings are null, and
            // ValueType is Regular.
            Uid = Guid.NewGuid();
            Attribute = attribute;
        }

        /// <summary>
        /// Gets or sets attribute value name.
        /// </summary>
        /// <value>Attribute value name.</value>
        public string Name { get; private set; }

        /// <summary>
        /// Gets or sets the int date value.
        /// </summary>
        /// <value>date value.</value>
        public string DateValue { get; set; }

        /// <summary>
        /// Gets or sets the database ID.
        /// </summary>
        /// <value>Database ID.</value>
        public string Id { get; private set; }

        /// <summary>
        /// Gets or sets the unique OID.
        /// </summary>
        /// <value>Unique OID.</value>
        public string Oid { get; private set; }

        /// <summary>
        /// Gets or sets the database ID of attribute to which this attribute value was added.
        /// </summary>
        /// <value>Database ID.</value>
        public string AddedId { get; set; }

        /// <summary>
        /// Gets or sets the unique OID of attribute to which this attribute value was added.
        /// </summary>
        /// <value>Unique OID.</value>
        public string AddedOid { get; set; }

        /// <summary>
        /// Gets or sets the <see cref="DataModel.Attribute"/> to which this attribute value belongs.
        /// </summary>
        /// <value>The attribute.</value>
        public Attribute Attribute { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this attribute value is added attribute value.
        /// (I.e. attribute already exist and this is additional attribute value.)
        /// </summary>
        /// <value>
        /// <c>true</c> if this attribute value is added attribute value; otherwise, <c>false</c>.
        /// </value>
        public bool IsAdded { get; set; }

        /// <summary>
        /// Gets a linked <see cref="Process"/>.
        /// </summary>
        /// <value>Linked <see cref="Process"/>.</value>
        public string Process { get; private set; }

        /// <summary>
        /// Gets the workflow linked to this attribute.
        /// </summary>
        /// <value>The workflow identifier.</value>
        public string WorkflowId { get; private set; }

        /// <summary>
        /// Gets the workflow linked to this attribute.
        /// </summary>
        /// <value>The workflow identifier.</value>
        public string WorkflowName { get; private set; }

        /// <summary>
        /// Gets the process or Workflow name of this attribute.
        /// </summary>
        /// <value>The process or Workflow name.</value>
        public string ProcessOrWorkflowName { get; private set; }

        /// <summary>
        /// Gets or sets position in list of this attribute value.
        /// </summary>
        /// <value>Position.</value>
        public int Position { get; set; }

        /// <summary>
        /// Gets a value indicating whether this attribute has linked process.
        /// </summary>
        /// <value>
        /// <c>true</c> if this attribute value has linked process; otherwise, <c>false</c>.
        /// </value>
        public bool HasLinkedProcess { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="AttributeValue"/> is in set.
        /// </summary>
        /// <value><c>true</c> if this <see cref="AttributeValue"/> is in set; otherwise, <c>false</c>.</value>
        public bool IsInSet { get; set; }

        /// <summary>
        /// When Value type is User, this value is the Login of the user. We need an enum to separate. 
        /// </summary>
        /// <value>ValueType as enum.</value>
        public ValueTypeEnum ValueType { get; set; }

        /// <summary>
        /// Tells how Value in serialization is read. With User, the text is the user's login.
        /// </summary>
        public enum ValueTypeEnum
        {
            Regular,
            Date,
            User
        }

        public bool IsRemoved { get; set; }


        // can be two equal items from different groups and we need to diff them.
        /// <summary>
        /// Gets the unique UID.
        /// </summary>
        /// <value>Unique UID.</value>
        public Guid Uid { get; private set; }

        /// <summary>
        /// Gets or sets flag indicating if this value is new.
        /// </summary>
        /// <value><c>true</c> if this value is new; otherwise, <c>false</c>.</value>
        public bool IsNew
        {
            get => _isNew;
            set
            {
                if (_isNew != value)
                {
                    _isNew = value;
                    OnPropertyChanged("IsNew");
                }
            }
        }

        /// <summary>
        /// Gets or sets flag indicating if this value is new only in this set.
        /// </summary>
        /// <value><c>true</c> if this value is new in set; otherwise, <c>false</c>.</value>
        public bool IsNewInSet
        {
            get => _isNewInSet;
            set
            {
                if (_isNewInSet != value)
                {
                    _isNewInSet = value;
                    OnPropertyChanged("IsNewInSet");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="AttributeValue"/> is dirty.
        /// </summary>
        /// <value><c>true</c> if this <see cref="AttributeValue"/> is dirty; otherwise, <c>false</c>.</value>
        public bool IsDirty
        {
            get => _isDirty;
            set
            {
                if (_isDirty != value)
                {
                    _isDirty = value;
                    OnPropertyChanged("IsDirty");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="AttributeValue"/> should be removed from database.
        /// </summary>
        /// <value><c>true</c> if the value should be removed from database; otherwise, <c>false</c>.</value>
        public bool RemoveRequired
        {
            get => _removeRequired;
            set
            {
                if (_removeRequired != value)
                {
                    _removeRequired = value;
                    OnPropertyChanged("RemoveRequired");
                }
            }
        }

        #region Attribute value data

        /// <summary>
        /// Gets or sets the valid from date.
        /// </summary>
        /// <value>The valid from date.</value>
        public DateTime? ValidFrom
        {
            get => _validFrom;
            set
            {
                if (_validFrom != value)
                {
                    _validFrom = value;
                    OnPropertyChanged("ValidFrom");
                }
            }
        }

        /// <summary>
        /// Gets or sets the valid to date.
        /// </summary>
        /// <value>The valid to date.</value>
        public DateTime? ValidTo
        {
            get => _validTo;
            set
            {
                if (_validTo != value)
                {
                    _validTo = value;
                    OnPropertyChanged("ValidTo");
                }
            }
        }

        /// <summary>
        /// Gets or sets a personal memo for the attribute.
        /// </summary>
        /// <value>
        /// The personal memo.
        /// </value>
        public string Memo
        {
            get => _memo;
            set
            {
                if (_memo != value)
                {
                    _memo = value;
                    OnPropertyChanged("Memo");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [create linked process].
        /// </summary>
        /// <value>
        /// <c>true</c> if [create linked process]; otherwise, <c>false</c>.
        /// </value>
        public bool CreateLinkedProcess
        {
            get => _createLinkedProcess;
            set
            {
                if (_createLinkedProcess != value)
                {
                    _createLinkedProcess = value;
                    OnPropertyChanged("CreateLinkedProcess");
                }
            }
        }

        /// <summary>
        /// Gets or sets the workflow responsible.
        /// </summary>
        /// <value>
        /// The workflow responsible.
        /// </value>
        public User WorkflowResponsible
        {
            get => _workflowResponsible;
            set
            {
                if (_workflowResponsible != value)
                {
                    _workflowResponsible = value;
                    OnPropertyChanged("WorkflowResponsible");
                }
            }
        }

        /// <summary>
        /// Gets the workflow responsible possible list.
        /// </summary>
        /// <value>
        /// The workflow responsible possible list.
        /// </value>
        public IList<User> WorkflowResponsibleList { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="AttributeValue"/> is in list.
        /// </summary>
        /// <value><c>true</c> if this <see cref="AttributeValue"/> is in list; otherwise, <c>false</c>.</value>
        public bool IsInList
        {
            get => _isInList;
            set
            {
                if (_isInList != value)
                {
                    _isInList = value;
                    OnPropertyChanged("IsInList");
                }
            }
        }

        #endregion Attribute value data

        /// <summary>
		/// Determines whether the <see cref="AttributeValue"/> is similar to the specified object.
		/// </summary>
		/// <param name="other">The object to compare with this instance.</param>
		/// <returns><c>true</c> if specified <see cref="AttributeValue"/> is similar to the specified object; otherwise, <c>false</c>.</returns>
		public bool IsSimilar(AttributeValue other)
        {
            // Similarity ignores Uid, dates and memo, and matches on value, attribute and group
            // names only. It throws if either side has no Attribute or Group.
            if (Name != other.Name)
            {
                return false;
            }

            if (Attribute.Name != other.Attribute.Name)
            {
                return false;
            }

            if (Attribute.Group.Name != other.Attribute.Group.Name)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Determines whether this attribute value has a linked process.
        /// </summary>
        /// <returns><c>true</c> if this instance has a linked process; otherwise, <c>false</c>.</returns>
        private bool HasProcessOrWorkflow()
        {
            // on attribute value
            if (!string.IsNullOrEmpty(Process) || !string.IsNullOrEmpty(WorkflowId))
			{
                // Checks in order: the value itself, then its attribute, then the attribute's
                // group. The first non-empty Process or WorkflowId is enough.
                return true;
            }

            // on attribute
            if (!string.IsNullOrEmpty(Attribute.Process) || !string.IsNullOrEmpty(Attribute.WorkflowId))
			{
                return true;
            }

            // on attribute group
            if (!string.IsNullOrEmpty(Attribute.Group.Process) || !string.IsNullOrEmpty(Attribute.Group.WorkflowId))
			{
                return true;
            }

            return false;
        }
        /// <summary>
        /// Determines whether the specified <see cref="AttributeValue"/> is equal to this instance.
        /// </summary>
        /// <param name="other">The <see cref="AttributeValue"/> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="AttributeValue"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        private bool Equals(AttributeValue other)
        {
            // Uid is set only in constructors, so two separately constructed instances never
            // compare equal, even with identical data.
            if (!Uid.Equals(other.Uid))
            {
                return false;
            }

            if (Name != other.Name)
            {
                return false;
            }

            if (Attribute.Name != other.Attribute.Name)
            {
                return false;
            }

            // Nullable Equals treats two nulls as equal and null against a date as unequal.
            if (!ValidFrom.Equals(other.ValidFrom))
            {
                return false;
            }

            if (!ValidTo.Equals(other.ValidTo))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Called when property value changed.
        /// It is necessary for Add-in.
        /// </summary>
        /// <param name="propertyName">Name of the changed  property.</param>
        private void OnPropertyChanged(string propertyName)
        {
            // Listed names are state flags that do not mark the value dirty. Any other property,
            // including dates, Memo and CreateLinkedProcess, sets IsDirty.
            if (!propertyName.Equals("IsNew") && !propertyName.Equals("IsNewInSet") && !propertyName.Equals("RemoveRequired") && !propertyName.Equals("IsDirty") && !propertyName.Equals("WorkflowResponsible") && !propertyName.Equals("IsInList"))
            {
                // Setting IsDirty calls back into this method with "IsDirty", which is excluded,
                // so the recursion stops after one level.
                IsDirty = true;
            }

            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Determines whether the specified <see cref="object"/> is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="object"/> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="object"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            // Null or any other type is unequal.
            if (!(obj is AttributeValue other))
            {
                return false;
            }

            return Equals(other);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            // Hash codes come from object identity. This matches Equals in practice only because
            // the Uid check already limits equality to one instance.
            return base.GetHashCode();
        }
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
