using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json;

namespace braraVio.Core.Interop.IO.Model
{
    /// <summary>The stream names of OLE documents and the extensions they stand for.</summary>
    public class StorageTypeMap
    {
        public List<StorageTypeMapping> Entries { get; set; } = new List<StorageTypeMapping>();

        /// <summary>Reads the map from a JSON resource of this assembly.</summary>
        public static StorageTypeMap FromResource(string resourceName)
        {
            using var stream = typeof(StorageTypeMap).Assembly.GetManifestResourceStream(resourceName);
            using var reader = new StreamReader(stream);
            return JsonConvert.DeserializeObject<StorageTypeMap>(reader.ReadToEnd());
        }
    }
}
