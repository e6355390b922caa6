/*
 * Extension and helper methods: loop helpers that run work on pool threads, a filter for readable,
 * selectable columns, readers for text resources embedded in this assembly, a chunking helper and
 * a mapping from SQL type names to SQLFieldType. The resource readers share the static assembly
 * field, so they only see resources compiled into the assembly that holds this class.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Data.SqlClient;
using braraVio.Search.Model;
using System.Reflection;

namespace braraVio.Search
{
	public static class Extensions
	{
        private static Assembly assembly = Assembly.GetExecutingAssembly();

        public static void ForEach<T>(this IEnumerable<T> collection, Action<T> action)
        {
            foreach (T item in collection)
            {
                action(item);
            }
        }

        /// <summary>
        /// Runs the whole loop as a single task on a pool thread, so items are still handled one at
        /// a time and in order.
        /// </summary>
        public static Task ForEachAsync<T>(this IEnumerable<T> collection, Action<T> action)
        {
            return Task.Run(() => ForEach(collection, (T x) => { action(x); }));
        }

        /// <summary>
        /// Awaits each item's task before starting the next, so there is no parallelism, and
        /// results keep the input order.
        /// </summary>
        public static async Task<IEnumerable<T1>> ForEachAsync<T1, T2>(this IEnumerable<T2> collection, Func<T2, T1> action)
        {
            List<T1> result = new List<T1>();

            foreach (T2 item in collection)
            {
                var r = await Task.Run(() => { return action(item); });
                result.Add(r);
            }

            return result;
        }

        public static IEnumerable<ColumnModel> GetSelectableColumns(this IEnumerable<ColumnModel> collection)
        {
            List<ColumnModel> result = new List<ColumnModel>();

            // Copying into a list makes the filter run once, at call time, rather than on every
            // later enumeration.
            result.AddRange(collection
                .Where(x => x.Type != SQLFieldType.Unknown && x.CanRead  && x.Select));

            return result;
        }

        public static string ReadResource(string resource)
        {
            using (System.IO.Stream stream = assembly.GetManifestResourceStream(resource))
            {
                using (System.IO.StreamReader reader = new System.IO.StreamReader(stream))
                {
                    return reader.ReadToEnd();
                }
            }
        }

        public static IEnumerable<string> GetResourcesFromFolder(string folder)
        {
            List<string> items = new List<string>();

            // Matches by prefix on full manifest resource names and returns each resource's text,
            // not its name.
            assembly.GetManifestResourceNames()
              .Where(x => x.StartsWith(folder))
              .ForEach(x =>
              {
                  using (System.IO.Stream stream = assembly.GetManifestResourceStream(x))
                  {
                      using (System.IO.StreamReader reader = new System.IO.StreamReader(stream))
                      {
                          items.Add(reader.ReadToEnd());
                      }
                  }

              });
            return items;
        }


        public static IEnumerable<IEnumerable<T>> Splitt<T>(this IEnumerable<T> collection, int size)
        {
            // Groups by index divided by size, so five items with size 2 give [0,1], [2,3] and
            // [4]. Evaluation is deferred, so a size of zero only throws once the result is
            // enumerated.
            return collection.Select((item, inx) => new { item, inx })
                      .GroupBy(x => x.inx / size)
                      .Select(g => g.Select(x => x.item));
        }

        public static SQLFieldType GetTypeFromString(this string type)
        {
            // Matching is exact and case-sensitive, so names such as bigint, datetime2 or INT fall
            // through to Unknown, while any name containing char, such as nvarchar, maps to Text.
            if (type == "tinyint" || type == "int" || type == "float")
            {
                return SQLFieldType.Digit;
            }
            else if (type.Contains("char"))
            {
                return SQLFieldType.Text;
            }
            else if (type == "datetime")
            {
                return SQLFieldType.Date;
            }
            else if (type == "uniqueidentifier")
            {
                return SQLFieldType.Uniqueidentifier;
            }

            return SQLFieldType.Unknown;
        }


	}
}
