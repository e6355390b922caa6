namespace braraVio.Components.HTMLEMails
{
	/// <summary>
	/// Global constant attributes
	/// </summary>
	public static class GlobalConst
	{
		/// <summary>
		/// COM interface GUID 
		/// </summary>
		public const string InterfaceGuid = "0BDC5F8B-A0FE-40C8-92B3-0670C754342C";

		/// <summary>
		/// Class GUID
		/// </summary>
		public const string ClassGuid = "5F887E3B-0F7A-4D32-8F14-C637BC87E7CB";

		/// <summary>
		/// COM-Programm ID (COM package)
		/// </summary>
		public const string ProgID_Mailer   = "braraVio.Components.HTMLEMails.Mailer";

		/// <summary>
		/// User interface COM-Programm ID (COM package)
		/// </summary>
		public const string ProgID_GUI = "braraVio.Components.HTMLEMails.GUI.GuiDispatcher";
	}
}
