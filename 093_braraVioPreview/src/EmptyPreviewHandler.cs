namespace braraVio.Preview
{
	/// <summary>
	/// Shows a blank pane where there is nothing to preview.
	/// </summary>
	public class EmptyPreviewHandler : PreviewHandler
	{
		public EmptyPreviewHandler()
		{
			this.BackColor = System.Drawing.Color.White;
			this.Name = "EmptyPreviewHandler";
		}
	}
}
