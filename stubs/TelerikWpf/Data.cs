// Stand-in for Telerik's data filters (Telerik.Windows.Data): a filter on one member of an item
// (contains, equals) and a composite of filters joined by And or Or, which the grid applies.
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;

namespace Telerik.Windows.Data
{
    public enum FilterOperator { IsEqualTo, IsNotEqualTo, Contains }

    public enum FilterCompositionLogicalOperator { And, Or }

    public interface IFilterDescriptor
    {
        bool SatisfiesFilter(object item);
    }

    public class FilterDescriptor : IFilterDescriptor
    {
        public string Member { get; set; }
        public FilterOperator Operator { get; set; }
        public object Value { get; set; }
        public bool IsCaseSensitive { get; set; }

        public bool SatisfiesFilter(object item)
        {
            var value = item?.GetType().GetProperty(Member)?.GetValue(item, null);
            var comparison = IsCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            // Both sides are compared as text in the current culture, unlike Telerik's filter
            // descriptors, which compare the member's typed value with Value.
            var text = Convert.ToString(value, CultureInfo.CurrentCulture) ?? "";
            var wanted = Convert.ToString(Value, CultureInfo.CurrentCulture) ?? "";
            switch (Operator)
            {
                case FilterOperator.Contains: return text.IndexOf(wanted, comparison) >= 0;
                case FilterOperator.IsNotEqualTo: return !string.Equals(text, wanted, comparison);
                default: return string.Equals(text, wanted, comparison);
            }
        }
    }

    public class CompositeFilterDescriptor : IFilterDescriptor
    {
        public FilterCompositionLogicalOperator LogicalOperator { get; set; }
        public Collection<IFilterDescriptor> FilterDescriptors { get; } = new Collection<IFilterDescriptor>();

        public bool SatisfiesFilter(object item)
            => LogicalOperator == FilterCompositionLogicalOperator.And
                ? FilterDescriptors.All(f => f.SatisfiesFilter(item))
                : FilterDescriptors.Count == 0 || FilterDescriptors.Any(f => f.SatisfiesFilter(item));
    }
}
