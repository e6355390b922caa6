namespace braraVio.Components.HTMLEMails.Setting
{
    /// <summary>
    /// The global constants.
    /// </summary>
    public static class GlobalConst
    {
        /// <summary>
        /// SMTP-Settings-User-Property-Präfix.
        /// </summary>
        public const string SuffixOSDM = @"OSFM_";

        /// <summary>
        /// Settings type Tenant.
        /// </summary>
        public const string OsfmAccountType_Tenant = @"Tenant";

        /// <summary>
        /// Settings type User.
        /// </summary>
        public const string OsfmAccountType_User = @"User";

        /// <summary>
        /// Gets or sets the e-mail address of the sender account.
        /// </summary>
        public const string OsfmEMail = @"OSFM_EMail";

        /// <summary>
        /// Gets or sets the display name of the sender account.
        /// </summary>
        public const string OsfmDisplayName = @"OSFM_DisplayName";

        /// <summary>
        /// Gets or sets the user name of the sender account.
        /// </summary>
        public const string OsfmUser = @"OSFM_User";

        /// <summary>
        /// Mail User-Property: Gets or sets the mail server name.
        /// </summary>
        public const string OsfmMailServer = @"OSFM_MailServer";

        /// <summary>
        /// Gets or sets the user password of the sender account.
        /// </summary>
        public const string OSFM_PasswordHash = @"OSFM_PasswordHash";

        /// <summary>
        /// Gets or sets the StartTLS usage for the sender account.
        /// </summary>
        public const string OsfmStartTls = @"OSFM_StartTLS";

        /// <summary>
        /// Gets or sets the flag that indicates whether the sender account uses SSL for 
        /// connections.
        /// </summary>
        public const string OsfmUseSsl = @"OSFM_UseSSL";

        /// <summary>
        /// Gets or sets the flag that indicates whether the sender account ignores an invalid certificate.
        /// </summary>
        public const string OsfmIgnoreInvalidCert = @"OSFM_IgnoreInvalidCert";

        /// <summary>
        /// Gets or sets the authentication methode for the sender account.
        /// </summary>
        public const string OsfmSmtpAuthMethod = @"OSFM_SmtpAuthMethod";

        /// <summary>
        /// Gets or sets the port number for SMTP access to the server.
        /// </summary>
        public const string OsfmPort = @"OSFM_Port";

        /// <summary>
        /// Gets or sets the Domain to access to the server.
        /// </summary>
        public const string OsfmDomain = @"OSFM_Domain";

        /// <summary>
        /// Specifies the message format constants.
        /// </summary>
        public enum SendTypes
        {
            /// <summary>
            /// HTML message.
            /// </summary>
            SendType_Html,

            /// <summary>
            /// Text message.
            /// </summary>
            SendType_Text,

            /// <summary>
            /// HTML message created using the winword.
            /// </summary>
            SendType_WordHtml,

            // The spellings that 004's Mail and Mailer use for these values.
            HTML = SendType_Html,
            TXT = SendType_Text,
            TEXT = SendType_Text,
            WORD = SendType_WordHtml,
            WORD_HTML = SendType_WordHtml
        }

        /// <summary>
        /// Gets the the table for storing of the already sent e-mails.
        /// </summary>
        public static readonly string SendEntryTableName = @"OSFM_GesendeteEmails";

        /// <summary>
        /// E-Mail-Konto Dialogueinstellungen - Dialogtitel.
        /// </summary>
        public static readonly string AccountDialogTitle = @"HTML-E-Mails Kontoeinstellung";

        /// <summary>
        /// Einstellung Typ Mandant: "Keine Verschlüsselung".
        /// </summary>
        public const string NoEncryption = @"Keine Verschlüsselung";

        /// <summary>
        /// Einstellung Typ Mandant: "SSL".
        /// </summary>
        public const string Ssl = @"SSL";

        /// <summary>
        /// Einstellung Typ Mandant: "TLS, wenn möglich".
        /// </summary>
        public const string TlsIfPossible = @"TLS, wenn möglich";

        /// <summary>
        /// Einstellung Typ Mandant: "Auto".
        /// </summary>
        public const string Auto = @"Auto";

        /// <summary>
        /// Einstellung Typ Mandant: "LOGIN".
        /// </summary>
        public const string Login = @"LOGIN";

        /// <summary>
        /// Einstellung Typ Mandant: "PLAIN".
        /// </summary>
        public const string Plain = @"PLAIN";

        /// <summary>
        /// Einstellung Typ Mandant: "CRAM-MD5".
        /// </summary>
        public const string Crammd5 = @"CRAM-MD5";

        /// <summary>
        /// Einstellung Typ Mandant: "NTLM".
        /// </summary>
        public const string Ntlm = @"NTLM";

        #region Test Mail

        /// <summary>
        /// Test-Mail-Betreff.
        /// </summary>
        public const string TestMailSubject = "braraVio HTML-E-Mails";

        /// <summary>
        /// Test-Mail-Text.
        /// </summary>
        public const string TestMailText = @"Testnachricht gesendet...";

        /// <summary>
        /// Test-Mail-HTML-Text.
        /// </summary>
        public const string TestMailHtmlText = @"<HTML><BODY><H2>Testnachricht gesendet...</H2></BODY></HTML>";

        /// <summary>
        /// E-Mail-Empfänger Dialogeinstellungen - Adressquelleintrag.
        /// </summary>
        public const string AddressSource_PropertyName = @"OSFM_AdressSource";

        /// <summary>
        /// Benutzereinstellungen-Dialog
        /// </summary>
        public static readonly string UserSettingDialogTitle = @"HTML-E-Mails Konto auswählen";

        #endregion Test Mail

        /// <summary>
        /// Voreinstellung Port.
        /// </summary>
        public const int DefaultPort = 25;

        /// <summary>
        /// Voreinstellung Authentifizierung.
        /// </summary>
        public const string DefaultSmtpAuthMethod = Auto;

        /// <summary>
        /// BraraVio-Server-Mandanten Tabelle.
        /// </summary>
        public static readonly string OsmdMandanten = @"OSMD_Mandanten";

        /// <summary>
        /// BraraVio-Server-Title-Prefix.
        /// </summary>
        public static readonly string TitlePrefix = @"HTML-E-Mails";

        /// <summary>
        /// BraraVio-Server-Title-Join-Zeichen.
        /// </summary>
        public static readonly string TitleJoin = @" | ";

        /// <summary>
        /// Log-Konfiguration-Dateiname.
        /// </summary>
        public const string LogFileName = @"HTMLEMails_GUI.config";
    }
}
