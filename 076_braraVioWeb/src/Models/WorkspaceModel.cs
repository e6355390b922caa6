using System.Collections.Generic;

namespace braraVio.Web.Models
{
    /// <summary>
    /// A desktop workspace; its view is named after it. The predefined ones: addresses first,
    /// processes second.
    /// </summary>
    public class WorkspaceModel
    {
        public static IEnumerable<KeyValuePair<string, WorkspaceModel>> PredefinedWorkspaceModels { get; } = new[]
        {
            new KeyValuePair<string, WorkspaceModel>("Adressen", new WorkspaceModel { Name = "Adressen" }),
            new KeyValuePair<string, WorkspaceModel>("Vorgaenge", new WorkspaceModel { Name = "Vorgaenge" })
        };

        public string Name { get; set; }
    }
}
