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

			return DisplayName == indexDescriptor.DisplayName && Expresssion == indexDescriptor.Expresssion &&
			       Name == indexDescriptor.Name && Title == indexDescriptor.Title;
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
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
