using System;
using System.Collections.Generic;

namespace braraVio.CRM.Attributes.DataModel
{
	/// <summary>
	/// Represents an object that stores attribute information.
	/// </summary>
	public class Attribute
	{
		/// <summary>
		/// The list is created once and exposed by reference, so callers add and remove values
		/// directly on it.
		/// </summary>
		private readonly List<AttributeValue> _attributeValues = new List<AttributeValue>();

		/// <summary>
		/// Initializes a new instance of the <see cref="Attribute"/> class.
		/// </summary>
		/// <param name="name">Attribute name.</param>
		/// <param name="id">Attribute database ID.</param>
		/// <param name="group">The <see cref="Group"/> to which this attribute belongs.</param>
		/// <param name="process">The <see cref="Process"/> to which this attribute belongs.</param>
		/// <param name="workflowId">The workflow identifier.</param>
		/// <param name="workflowName">The workflow Name.</param>
		/// <param name="position">Position in list of this attribute.</param>
		/// <param name="oid">Attribute unique OID.</param>
		/// <exception cref="ArgumentNullException">Thrown when <paramref name="name"/> is <c>null</c> or empty.</exception>
		public Attribute(string name, string id, Group group, string process, string workflowId, string workflowName, int position, string oid)
		{
			// Only this constructor checks the name. The group-only constructor leaves Name null
			// for a type that is not yet stored.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException("name");
			}

			Name = name;
			Id = id;
			Oid = oid;
			// Group is required by Equals, which reads Group.Name without a null check. A null
			// group here makes comparison throw.
			Group = group;

			Process = process;
			WorkflowId = workflowId;
			WorkflowName = workflowName;
			Position = position;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Attribute"/> class.
		/// It is necessary to create empty attribute for adding new attribute type to database.
		/// </summary>
		/// <param name="group">The <see cref="Group"/> to which this attribute belongs.</param>
		public Attribute(Group group)
		{
			// Only Group is set. Name, Id, Oid and workflow fields stay null and Position is 0
			// until the caller fills the settable ones.
			Group = group;
		}

		/// <summary>
		/// Gets or sets attribute name.
		/// </summary>
		/// <value>Attribute name.</value>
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
		/// Gets or sets the <see cref="Group"/> to which this attribute belongs.
		/// </summary>
		/// <value>The attribute <see cref="Group"/>.</value>
		public Group Group { get; set; }

		/// <summary>
		/// Gets or sets linked <see cref="Process"/> for new attribute.
		/// </summary>
		/// <value>Linked <see cref="Process"/>.</value>
		public string Process { get; set; }

		/// <summary>
		/// Gets or sets the workflow linked to this attribute.
		/// </summary>
		/// <value>The workflow identifier.</value>
		public string WorkflowId { get; set; }

		/// <summary>
		/// Gets or sets the workflow linked to this attribute.
		/// </summary>
		/// <value>The workflow identifier.</value>
		public string WorkflowName { get; set; }

		/// <summary>
		/// Gets or sets position in list of this attribute.
		/// </summary>
		/// <value>Position.</value>
		public int Position { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="Attribute"/> is in set.
		/// </summary>
		/// <value><c>true</c> if this <see cref="Attribute"/> is in set; otherwise, <c>false</c>.</value>
		public bool IsInSet { get; set; }

		/// <summary>
		/// Gets attribute values.
		/// </summary>
		/// <value>Attribute values.</value>
		public List<AttributeValue> AttributeValues => _attributeValues;

		/// <summary>
		/// Determines whether the specified <see cref="System.Object"/> is equal to this instance.
		/// </summary>
		/// <param name="obj">The <see cref="System.Object"/> to compare with this instance.</param>
		/// <returns><c>true</c> if the specified <see cref="System.Object"/> is equal to this instance; otherwise, <c>false</c>.</returns>
		public override bool Equals(object obj)
		{
			// Anything that is not an Attribute, including null, is unequal.
			if (!(obj is Attribute other))
			{
				return false;
			}

			return Equals(other);
		}

		/// <summary>
		/// Determines whether the specified <see cref="T:braraVio.CRM.Attributes.DataModel.Attribute" /> is equal to this instance.
		/// </summary>
		/// <param name="other">The <see cref="T:braraVio.CRM.Attributes.DataModel.Attribute" /> to compare with this instance.</param>
		/// <returns><c>true</c> if the specified <see cref="T:braraVio.CRM.Attributes.DataModel.Attribute" /> is equal to this instance; otherwise, <c>false</c>.</returns>
		private bool Equals(Attribute other)
		{
			// Identity is the pair of attribute name and group name. Id, Oid, position and values
			// are ignored, so copies loaded separately compare equal.
			if (Name != other.Name)
			{
				return false;
			}

			if (Group.Name != other.Group.Name)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Returns a hash code for the current <see cref="T:System.Object" />.
		/// </summary>
		/// <returns>
		/// A 32-bit signed integer hash code.
		/// </returns>
		public override int GetHashCode()
		{
			// Hash codes come from the name pair used by Equals.
			unchecked
			{
				return ((Name?.GetHashCode() ?? 0) * 397) ^ (Group?.Name?.GetHashCode() ?? 0);
			}
		}
    }
}
