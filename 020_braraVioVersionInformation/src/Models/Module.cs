/*
 * Names a module and holds the ProgId used to find its file.
 */
namespace braraVio.Version.Information.Models;

internal class Module
{

    public string Name { get; set; }

    public string ProgId { get; set; }

}
