namespace braraVio.Web.Models
{
    /// <summary>
    /// A grid splitter's position in a workspace, as AccountController.GetGridSplitter writes it.
    /// </summary>
    public class GridSplitterModel
    {
        public string Id { get; set; }

        public string Orientation { get; set; }

        public double Position { get; set; }

        public string Workspace { get; set; }
    }
}
