/*
 * Describes one table field and the actions to apply to it, built from a 'target' XML element.
 * CreateFromXNode requires non-empty 'table' and 'field' attributes. It then passes every
 * descendant element to ActionFactory and keeps the non-null actions in document order.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.OdbUtil.Model
{
    public class Target
	{
		#region Fields
		private readonly IList<UtilityAction> _actions = new List<UtilityAction>();
		#endregion

		#region Properties
		public IList<UtilityAction> Actions
		{
			get
			{
				return _actions;
			}
		}

		public string Field { get; set; }

		public string Table { get; set; }
		#endregion

		#region Methods
		public static Target CreateFromXNode(XElement node)
		{
			var tableAttribute = node.Attribute("table");
			if (tableAttribute == null || string.IsNullOrEmpty(tableAttribute.Value))
			{
				throw new System.ArgumentOutOfRangeException("node", "Attribute 'table' not set");
			}

			var fieldAttribute = node.Attribute("field");
			if (fieldAttribute == null || string.IsNullOrEmpty(fieldAttribute.Value))
			{
				throw new System.ArgumentOutOfRangeException("node", "Attribute 'field' not set");
			}

			var target = new Target()
						 {
							 Field = fieldAttribute.Value,
							 Table = tableAttribute.Value
						 };

			// Descendants includes nested elements at any depth, not only direct children. ToList
			// is needed because ForEach is defined on List, not on IEnumerable.
			node.Descendants()
				.Select(ActionFactory.CreateFrom)
				.Where(action => action != null)
				.ToList()
				.ForEach(action => target.Actions.Add(action));

			return target;
		}
		#endregion
	}
}
