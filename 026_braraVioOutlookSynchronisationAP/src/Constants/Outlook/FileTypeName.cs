/*
 * File type name for vCard contact files, spelled VCF.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class FileTypeName
    {
        public const string VCF = "VCF";
    }
}
