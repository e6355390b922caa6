/*
 * Parses a query string such as "a=1&b=2" into a dictionary of field names and values, whose keys
 * are also exposed as RequiredFields.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Search
{
    internal class SQLConditionOptions
    {
        private Dictionary<string, string> _conditions;

        public System.Collections.Generic.List<string> RequiredFields
        {
            get { return _conditions.Select(x => x.Key).ToList(); }
        }
        public Dictionary<string, string> Conditions
        {
            get { return _conditions; }
        }
        public SQLConditionOptions(string query)
        {
            _conditions = new Dictionary<string, string>();
            // A pair without '=' makes sep[1] throw IndexOutOfRangeException, and a repeated name
            // makes Add throw. In "a=b=c" only "b" is kept as the value.
            query.Split('&').ForEach(x =>
            {
                var sep = x.Split('=');
                _conditions.Add(sep[0], sep[1]);
            });
        }
    }
}
