namespace braraVio.ePost.Filing
{
	/// <summary>
	/// Plain settings holder; every flag defaults to false when not set.
	/// </summary>
	public sealed class Settings
	{
		public bool DeleteAfterArchiving { get; set; }

		public bool IsAutoPositionEnabled { get; set; }

		/// <summary>
		/// Erstellung von Dokument
		/// <remarks>
		/// Wurde kein Wert im Setting-File hinterlegt, so ist der Wert NULL.
		/// </remarks>
		/// </summary>
		public bool? StoreMessageAsDocument { get; set; }

		public bool IsAutoExpandEnabled { get; set; }

		public bool ShowHiddenRecords { get; set; }

		/// <summary>
		/// Arbeiten im klassischen modus. Suche in clientübersicht. Abwesend seitens DMS-Server
		/// </summary>
		public bool IsClassicMode { get; set; }
	}
}
