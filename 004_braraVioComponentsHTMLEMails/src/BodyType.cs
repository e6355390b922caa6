namespace braraVio.Components.HTMLEMails
{
	/// <summary>
	/// Send type of the e-mail
	/// </summary>
	/// <version>1.0</version>
	public enum BodyType
	{
		/// <summary>
		/// Rich text format (HTML)
		/// </summary>
		HTML,

		/// <summary>
		/// Plain text format
		/// </summary>
		TXT,

		// The spelling that 039's MailInspectorDialog uses for plain text.
		PlainText = TXT
	}
}
