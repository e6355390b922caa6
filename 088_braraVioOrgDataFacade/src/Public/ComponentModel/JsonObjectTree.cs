/*
 * Copies a parsed JSON object into a dictionary and recursively turns each nested value whose
 * exact type is Dictionary<string, object> into a JsonObjectTree; all other values, lists
 * included, are copied as they are.
 */
using System.Collections.Generic;
using braraVio.Common.Diagnostics;

namespace braraVio.OrgDataFacade.Public.ComponentModel
{
    public class JsonObjectTree : Dictionary<string, object>
    {
        public JsonObjectTree(IDictionary<string, object> otree)
        {
            Guard.ArgumentNotNull(otree, "Json object tree");
            foreach(var pair in otree)
            {
                Add(pair.Key, pair.Value?.GetType() == typeof(Dictionary<string, object>) 
                ? new JsonObjectTree((IDictionary<string, object>)pair.Value) : pair.Value);
            }
        }
    }
}
