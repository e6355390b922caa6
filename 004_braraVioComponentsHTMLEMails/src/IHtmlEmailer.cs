using braraVio.Interop.DbServer;
using System.Runtime.InteropServices;

namespace braraVio.Components.HTMLEMails
{
	/// <summary>
	/// Public COM interface of type "IHtmlEmailer"
	/// </summary>
	/// <version>1.0</version>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Guid(GlobalConst.InterfaceGuid)]
	public interface IHtmlEmailer
	{
		/// <summary>
		/// Check, if the sender of mailer is initialized or not
		/// </summary>
		/// <value>true initialised, otherwise false.</value>
		/// <version>1.0</version>
		bool IsInitialized
		{
			// Get-only, so COM clients can read this state but never set it. In a dual interface
			// each accessor takes its own vtable slot in declaration order, so adding a setter
			// here would shift every later member for clients already bound to this interface
			// GUID.
			get;
		}
		
		/// <summary>
		/// Initializes <c>HtmlEmailer</c>
		/// </summary>
		/// <param name="odb">Database connection odette instance.</param>
		/// <param name="user">The currently used user <c>HtmlEmailer</c>.</param>
		/// <returns>true if successful, otherwise false.</returns>
		/// <version>1.0</version>
		bool Init( Database odb, User user );

		/// <summary>
		/// Opens a SMTP mail procedure
		/// </summary>
		/// <param name="accountType">Account / Mail-Protocoll type</param>
		/// <param name="user">Odette user instance</param>
		/// <param name="isCstm">True, if connection target is a custom connection. Otherwise, default is parameter falses.</param>
		/// <example>
		/// Visual Basic example:
		/// <code>
		/// Call mail.OpenSmtpConnection("SMTP", m_oUser)
		/// ' ...Send mail...
		/// Call mail.CloseSmtpConnection()
		/// </code>
		/// </example>
		/// <version>1.0</version>
		void OpenSmtpConnection(string accountType, User user, bool isCstm = false);

		/// <summary>
		/// Creates a new <c>emlKit</c>
		/// </summary>
		/// <version>1.0</version>
		void CreateNewMail();

		/// <summary>
		/// Add file path reference to mail's attachment list.
		/// </summary>
		/// <param name="filePath">File path to add to mail instance.</param>
		/// <version>1.0</version>
		void AddAttachment(string filePath);

		/// <summary>
		/// Send a text message e-mail.
		/// </summary>
		/// <param name="recipient">The recipient of the e-mail.</param>
		/// <param name="subject">Subject / headline of the e-mail.</param>
		/// <param name="text">Text message of mail as enhanced text format (RTF).</param>
		/// <param name="createSendEntry">Set to True, if send message shall stored in the system log table.</param>
		/// <version>1.0</version>
		void SendTextMail(string recipient, string subject, string text, bool createSendEntry = true);

		/// <summary>
		/// Sends the mail with HTML text message.
		/// </summary>
		/// <param name="recipient">The recipient of the e-mail.</param>
		/// <param name="subject">Subject / headline of the e-mail.</param>
		/// <param name="html">The HTML code that defines the text message.</param>
		/// <param name="createSendEntry">Set to True, if send message shall stored in the system log table.</param>
		/// <remarks>Type: Public - Name: SendHTMLMail</remarks>
		/// <version>1.0</version>
		void SendHTMLMail(string recipient, string subject, string html, bool createSendEntry = true);

		/// <summary>
		/// Reads an HTML file and sends it by calling function SendHTMLMail.
		/// </summary>
		/// <param name="recipient">The recipient of the e-mail.</param>
		/// <param name="subject">Subject / headline of the e-mail.</param>
		/// <param name="filePath">The path to the HTML file.</param>
		/// <param name="createSendEntry">Set to True, if send message shall stored in the system log table.</param>
		/// <version>1.0</version>
		void SendWordHTML( string recipient, string subject, string filePath, bool createSendEntry = true );

		/// <summary>
		/// Send a test e-mail without establishing a connection to the database.
		/// </summary>
		/// <param name="account">The mail account settings used to send the test mail.</param>
		/// <param name="recipient">The recipient e-mail adress.</param>
		/// <version>1.1</version>
		void SendTestMail(braraVio.Components.HTMLEMails.Setting.Account account, string recipient);

		/// <summary>
		/// Gets the DLL version of this class instance.
		/// </summary>
		/// <returns>Returns the DLL version.</returns>
		/// <version>1.0</version>
		string DLLVersion();

		/// <summary>
		/// Creates a timestamp based temporary folder for external file attachments.
		/// </summary>
		/// <returns>The local temporary folder path as a string.</returns>
		/// <version>1.0</version>
		string CreateTempfolder();

		/// <summary>
		/// Delete the mail temp folders.
		/// </summary>
		/// <version>1.0</version>
		void DeleteTempFolders();

		/// <summary>
		/// Deletes / unmounts the EML folderpath.
		/// </summary>
		/// <version>1.0</version>
		void DeleteTempFolder(string folderPath);

		/// <summary>
		/// Close the remaining connection resource of <c>HtmlEmailer.Mailer</c>.
		/// </summary>
		/// <version>1.0</version>
		void CloseSmtpConnection();

		/// <summary>
		/// Gets a human-readable mailinterface instance error description.
		/// </summary>
		/// <value>
		/// Returns the human-readable error description of the <c>braraVio.Components.HTMLEMails.Mailer</c> instance.
		/// </value>
		/// <version>1.0</version>
		string ErrorDescription
		{
			// Read-only for COM callers. Because the interface is dual with a fixed GUID, its
			// member order is part of the binary contract: inserting, removing or reordering
			// members above or below this one breaks early-bound clients compiled against the
			// existing layout.
			get;
		}

		/// <summary>
		/// Gets the last error number of the mailinterface IHtmlEmailer.
		/// </summary>
		/// <value>
		/// Returns the last error number of the <c>braraVio.Components.HTMLEMails.Mailer</c> instance.
		/// </value>
		/// <version>1.0</version>
		int ErrorNumber
		{
			// Pairs with ErrorDescription; a caller reads both after a failed call. Adding a
			// setter here would add a vtable slot and shift SMTPLog for existing early-bound
			// clients.
			get;
		}

		/// <summary>
		/// Last SMTP / IMAP protocoll log
		/// </summary>
		/// <value>
		/// Returns the last SMTP/IMAP protocoll log of a <c>braraVio.Components.HTMLEMails.Mailer</c>-Instance.
		/// </value>
		/// <version>1.0</version>
		string SMTPLog
		{
			// Last member of the interface, so new members can only be appended after it without
			// moving existing vtable slots. Any other layout change needs a new interface GUID.
			get;
		}
	}
}
