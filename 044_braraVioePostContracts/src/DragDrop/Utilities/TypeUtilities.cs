using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.ePost.Contracts.DragDrop.Utilities
{
    public static class TypeUtilities
    {
        /// <summary>
        /// Copies the items into a List&lt;T&gt; whose T is the most derived type that all of them
        /// share, so a drop target can tell the dragged items by the list's type.
        /// </summary>
        public static IEnumerable CreateDynamicallyTypedList(IEnumerable source)
        {
            var items = source.Cast<object>().ToList();
            var types = items.Where(i => i != null).Select(i => i.GetType()).Distinct().ToList();
            Type common = types.FirstOrDefault() ?? typeof(object);
            while (types.Any(t => !common.IsAssignableFrom(t))) common = common.BaseType ?? typeof(object);

            var list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(common));
            foreach (var item in items) list.Add(item);
            return list;
        }
    }
}
