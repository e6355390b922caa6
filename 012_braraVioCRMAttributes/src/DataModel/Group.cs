using System;
using System.Collections.Generic;

namespace braraVio.CRM.Attributes.DataModel
{
	/// <summary>
	/// Represents an object that stores attribute group information.
	/// </summary>
	public class Group
	{
		/// <summary>
		/// Created in the constructor and exposed by reference, so callers fill the group's
		/// attribute list directly.
		/// </summary>
		private readonly List<Attribute> _attributes;

		/// <summary>
		/// Initializes a new instance of the <see cref="Group"/> class.
		/// </summary>
		/// <param name="name">Name of the group.</param>
		/// <param name="id">Attribute group database ID.</param>
		/// <param name="process">The <see cref="Process"/> to which this attribute group belongs.</param>
		/// <param name="workflowId">The workflow identifier.</param>
		/// <param name="workflowName">The workflow Name.</param>
		/// <param name="position">Position in list of this attribute group.</param>
		/// <param name="oid">Attribute group unique OID.</param>
		public Group(string name, string id, string process, string workflowId, string workflowName, int position, string oid)
		{
			// No argument checks are made. A null name is stored and compares equal to other
			// groups with a null name.
			Name = name;
			Id = id;
			Oid = oid;
			Process = process;
			WorkflowId = workflowId;
			WorkflowName = workflowName;
			Position = position;
			_attributes = new List<Attribute>();
		}

		/// <summary>
		/// Gets or sets attribute group name.
		/// </summary>
		/// <value>Attribute group name.</value>
		public string Name { get; private set; }

		/// <summary>
		/// Gets or sets the database ID.
		/// </summary>
		/// <value>Database ID.</value>
		public string Id { get; set; }

		/// <summary>
		/// Gets or sets the unique OID.
		/// </summary>
		/// <value>Unique OID.</value>
		public string Oid { get; private set; }

		/// <summary>
		/// Gets or sets the <see cref="Process"/>
		/// to which this attribute group belongs.
		/// </summary>
		/// <value>The attribute <see cref="Process"/>.</value>
		public string Process { get; set; }

		/// <summary>
		/// Gets or sets the workflow linked to this attribute group.
		/// </summary>
		/// <value>The workflow identifier.</value>
		public string WorkflowId { get; set; }

		/// <summary>
		/// Gets or sets the workflow linked to this attribute group.
		/// </summary>
		/// <value>The workflow identifier.</value>
		public string WorkflowName { get; set; }

		/// <summary>
		/// Gets or sets position in list of this attribute group.
		/// </summary>
		/// <value>Position.</value>
		public int Position { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="Group"/> is in set.
		/// </summary>
		/// <value><c>true</c> if this <see cref="Group"/> is in set; otherwise, <c>false</c>.</value>
		public bool IsInSet { get; set; }

		/// <summary>
		/// Gets attributes contained in this group.
		/// </summary>
		/// <value>Attributes of this attribute group.</value>
		public List<Attribute> Attributes => _attributes;

		/// <summary>
		/// Determines whether the specified <see cref="System.Object"/> is equal to this instance.
		/// </summary>
		/// <param name="obj">The <see cref="System.Object"/> to compare with this instance.</param>
		/// <returns><c>true</c> if the specified <see cref="System.Object"/> is equal to this instance; otherwise, <c>false</c>.</returns>
		public override bool Equals(object obj)
		{
			if (!(obj is Group other))
			{
				return false;
			}

			return Equals(other);
		}

		/// <summary>
		/// Determines whether the specified <see cref="Group" /> is equal to this instance.
		/// </summary>
		/// <param name="other">The <see cref="Group" /> to compare with this instance.</param>
		/// <returns><c>true</c> if the specified <see cref="Group" /> is equal to this instance; otherwise, <c>false</c>.</returns>
		private bool Equals(Group other)
		{
			// Groups are identified by name alone. Id, Oid, position and workflow links are
			// ignored, so separately loaded copies compare equal.
			if (Name != other.Name)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns a hash code based on the name of the current <see cref="Group" />.
		/// </summary>
		/// <returns>
		/// A 32-bit signed integer hash code.
		/// </returns>
		public override int GetHashCode()
		{
			// Hash codes come from Name, as used by Equals.
			return Name?.GetHashCode() ?? 0;
		}
    }
}
