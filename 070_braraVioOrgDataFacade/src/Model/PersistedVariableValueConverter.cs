using System.Collections.ObjectModel;
using System.Linq;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A class to convert to and from JSON arrays.
    /// </summary>
    public class PersistedVariableValueConverter : JsonConverter
    {
        /// <summary>
        /// Determines whether this instance can convert the specified object type.
        /// </summary>
        /// <param name="objectType">Type of the object.</param>
        /// <returns>
        ///   <c>true</c> if this instance can convert the specified object type; otherwise, <c>false</c>.
        /// </returns>
        public override bool CanConvert(System.Type objectType) => true;

        /// <summary>
        /// Reads the specified reader and de-serialize the JSON string.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <param name="objectType">Type of the object.</param>
        /// <param name="existingValue">The existing value.</param>
        /// <param name="serializer">The serializer.</param>
        /// <returns>
        /// An array or null.
        /// </returns>
        public override object ReadJson(
            JsonReader reader, System.Type objectType, object existingValue, JsonSerializer serializer)
        {
            // The whole token is read as a collection of objects, so this converter expects a JSON
            // array.
            var r = serializer.Deserialize(reader, typeof(Collection<object>)) as Collection<object>;

            // An empty array and a missing value both come back as null, not as an empty array.
            if (r == null || r.Count == 0) { return null; }

            var result = new object[r.Count];

            // r.ToArray() runs once on every pass; with n items that is O(n²) copying.
            for (var i = 0; i < r.Count; i++) { result.SetValue(r.ToArray()[i], i); }

            return result;
        }

        /// <summary>
        /// Writes the specified writer an serialize the content to JSON.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="value">The value.</param>
        /// <param name="serializer">The serializer.</param>
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // Writing is delegated unchanged, so output shape matches normal serialisation.
            serializer.Serialize(writer, value);
        }
    }
}
