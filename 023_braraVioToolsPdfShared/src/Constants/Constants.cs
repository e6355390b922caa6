/*
 * Holds fixed values: file paths under the Files folder for a base configurations.json and
 * per-configuration variants, program and class identifiers, and the name, description and MIME
 * type of a Factur-X XML file.
 */
namespace braraVio.Tools.Pdf.Shared.Constants;

using braraVio.Tools.Pdf.Shared.Extensions;

public class ConfigFiles
{
    private const string FilesFolder = "Files";
    public static readonly string BaseJson = FilesFolder.GetFilePath("configurations.json");

    /// <summary>
    /// For configuration "Test", this yields the path for configurations.Test.json under Files.
    /// </summary>
    public static string GetJsonFile(string configuration)
    => FilesFolder.GetFilePath($"configurations.{configuration}.json");
}

public class ContractGuids
{
    // max 39 chars
    public const string ProgId = "braraVio.Tools.Pdf";
    public const string ClassId = "C5168B07-EF72-49A0-A303-BEDD09D70BFA";
}

public class Metadata
{
    public const string FileName = "factur-x.xml";
    public const string Description = "Factur-X";
    public const string MimeType = "application/xml";
}
