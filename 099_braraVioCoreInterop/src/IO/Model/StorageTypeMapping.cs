namespace braraVio.Core.Interop.IO.Model
{
    /// <summary>The extension of the document that an OLE stream of this name holds.</summary>
    public class StorageTypeMapping
    {
        public string Name { get; set; }

        public string Extension { get; set; }
    }
}
