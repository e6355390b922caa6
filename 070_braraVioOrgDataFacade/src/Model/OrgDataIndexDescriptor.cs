/*
 * Value object describing a named index with a display name, expression and title. Equality and
 * the hash code both use all four strings.
 */
using System;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	[Serializable]
	public class OrgDataIndexDescriptor :
		IOrgDataIndexDescriptor
	{
		public string DisplayName { get; set; }

		public string Expresssion { get; set; }

		public string Name { get; set; }

		public string Title { get; set; }

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(this, obj))
			{
				return true;
			}

			var indexDescriptor = obj as OrgDataIndexDescriptor;

			if (indexDescriptor == null)
			{
				return false;
			}

			// Strings compare ordinally and two nulls count as equal. obj must be an
			// OrgDataIndexDescriptor or a subclass; otherwise the result is false.
			return DisplayName == indexDescriptor.DisplayName && Expresssion == indexDescriptor.Expresssion &&
			       Name == indexDescriptor.Name && Title == indexDescriptor.Title;
		}

		public override int GetHashCode()
		{
			// unchecked lets the multiply-and-xor wrap instead of throwing. All-null properties
			// give 0. Changing a property changes the hash, so a descriptor must not be mutated
			// while it is held in a hashed collection.
			unchecked
			{
				var hash = DisplayName != null ? DisplayName.GetHashCode() : 0;
				hash = (hash * 397) ^ (Expresssion != null ? Expresssion.GetHashCode() : 0);
				hash = (hash * 397) ^ (Name != null ? Name.GetHashCode() : 0);
				hash = (hash * 397) ^ (Title != null ? Title.GetHashCode() : 0);
				return hash;
			}
		}

		public OrgDataIndexDescriptor()
		{
		}

		public OrgDataIndexDescriptor(string displayName, string expression, string name, string title)
		{
			DisplayName = displayName;
			Expresssion = expression;
			Name = name;
			Title = title;
		}
	}
}
