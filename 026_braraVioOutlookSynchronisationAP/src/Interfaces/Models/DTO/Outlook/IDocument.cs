namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook
{
    /// <summary>
    /// A file to store in a document field.
    /// </summary>
    public interface IDocument
    {
        string Filename { get; set; }
        byte[] Bytes { get; set; }
    }
}
