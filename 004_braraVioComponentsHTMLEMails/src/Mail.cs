using braraVio.Components.HTMLEMails.Setting;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace braraVio.Components.HTMLEMails
{

    /// <summary>
    /// Representation of an email that should be sent
    /// </summary>
    public class Mail
    {
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Shallow copy: the clone shares the recipient lists, attachment collections and LimiMail
        /// with the original, so changing one list changes both.
        /// </summary>
        public Mail Clone()
        {
            return (Mail)MemberwiseClone();
        }

        public string TemplatePath { get; set; }
        /// <summary>
        /// Representation of the mail body type - text or html see <see cref="BodyType"/>
        /// </summary>
        public BodyType BodyType { get; set; }
        /// <summary>
        /// Defines how a mail body should be transmitted. 
        /// </summary>
        /// <remarks>
        /// Use TXT for having a mailbody containing text only,
        /// use HTML for a mailbody in html format,
        /// use WORD if you want to send the html from a .htm-file
        /// </remarks>
        public Setting.GlobalConst.SendTypes SendType { get; set; }
        /// <summary>
        /// Gets a description of a send type
        /// </summary>
        public string SendTypesText
        {
            get
            {
                string result = string.Empty;
                // Send types not listed here give an empty description.
                switch (SendType)
                {
                    case Setting.GlobalConst.SendTypes.HTML:
                        result = "01 HTML";
                        break;
                    case Setting.GlobalConst.SendTypes.TXT:
                        result = "03 Text";
                        break;
                    case Setting.GlobalConst.SendTypes.WORD:
                        result = "04 Word-Html";
                        break;
                }
                return result;
            }
        }
        /// <summary>
        /// The e-mail address of the sender as a string
        /// </summary>
        public string Sender { get; set; }
        /// <summary>
        /// List containing the mail address of each recipient as a string
        /// </summary>
        public List<string> Recipients { get; set; }
        /// <summary>
        /// List containing the mail address of each CC recipient as a string
        /// </summary>
        public List<string> CCs { get; set; }
        /// <summary>
        /// List containing the mail address of each BCC recipient as a string
        /// </summary>
        public List<string> BCCs { get; set; }
        /// <summary>
        /// Defines the subject of the mail
        /// </summary>
        public string Subject { get; set; }
        /// <summary>
        /// The body of the mail in text format. 
        /// </summary>
        public string BodyText { get; set; }
        /// <summary>
        /// The body of the mail in html format
        /// </summary>
        public string BodyHtmlText { get; set; }
        /// <summary>
        /// A valid absolute filepath to a html file
        /// </summary>
        /// <remarks>
        /// The HTML of the mail will be built from this file. 
        /// Only one of the properties BodyText,
        /// BodyHTMLText, BodyFilePath can contain values.
        /// Be sure that the pictures' srcs that will be added to
        /// the mail body are correct.
        /// If the filePath is a relative path we will try to identify the correct file.
        /// </remarks>
        public string BodyFilePath { get; set; }
        /// <summary>
        /// Collection of attachments
        /// </summary>
        public ObservableCollection<Attachment> Attachments { get; set; }

        /// <summary>
        /// When set, PutMailIntoDb saves this object instead of converting the other fields, so it
        /// must be kept in step with them or left null.
        /// </summary>
        public Limilabs.Mail.IMail? LimiMail {get; set;}
        /// <summary>
        /// List of attachments that express images
        /// </summary>
        public List<Attachment> EmbeddedAttachments { get; set; }
        /// <summary>
        /// Gets or sets the smtp log.
        /// </summary>
        /// <value>
        /// The smtp log.
        /// </value>
        public string SMTPLogFull { get; set; }

        /// <summary>
        /// Name of the template file
        /// </summary>
        public string TemplateFileName { get; set; } = string.Empty;

        #region CTOR
        /// <summary>
        /// Every list and string starts non-null so builders can append without null checks;
        /// SendType keeps its enum default.
        /// </summary>
        public Mail()
        {
            BodyType = BodyType.TXT;
            Sender = string.Empty;
            Recipients = new List<string>(){};
            CCs = new List<string>(){};
            BCCs = new List<string>(){};
            Subject = string.Empty;
            BodyText = string.Empty;
            BodyHtmlText = string.Empty;
            BodyFilePath = string.Empty;
            LimiMail = null;
            Attachments = new ObservableCollection<Attachment>();
            EmbeddedAttachments = new List<Attachment>();
        }

        ///<summary>
        /// Constructor for creating a simple mail. Body has to be set as text
        ///</summary>
        public Mail(string sender, string recipient, string subject, string bodyText)
        {
            BodyType = BodyType.TXT;
            SendType = Setting.GlobalConst.SendTypes.TXT;
            Sender = sender;
            Recipients = new List<string>() { recipient}; 
            CCs = new List<string>(){};
            BCCs = new List<string>(){};
            Subject = subject;
            BodyText = bodyText;
            BodyHtmlText = string.Empty;
            BodyFilePath = string.Empty;
            LimiMail = null;
            Attachments = new ObservableCollection<Attachment>();
            EmbeddedAttachments = new List<Attachment>();
        }

        /// <summary>
        /// Constructor for creating an HTML mail containing the mailbody as a file
        /// </summary>
        /// <remarks>
        /// The file specified by the bodyFilePath need to be complete. All link etc. need to be relative
        /// </remarks>
        /// <param name="sender"></param>
        /// <param name="recipient"></param>
        /// <param name="subject"></param>
        /// <param name="bodyFilePath"></param>
        /// <param name="bodyType"></param>
        public Mail(string sender, string recipient, string subject, string bodyFilePath, BodyType bodyType = BodyType.HTML)
        {
            BodyType = bodyType;
            SendType = Setting.GlobalConst.SendTypes.WORD;
            Sender = sender;
            Recipients = new List<string>() { recipient};
            CCs = new List<string>(){};
            BCCs = new List<string>(){};
            Subject = subject;
            BodyText = string.Empty;
            BodyHtmlText = string.Empty;
            BodyFilePath = bodyFilePath;
            LimiMail = null;
            Attachments = new ObservableCollection<Attachment>();
            EmbeddedAttachments = new List<Attachment>();
        }

        ///<summary>
        /// Constructor for creating a HTML mail.
        ///</summary>
        public Mail(string sender, string recipient, string subject, string bodyHtmlText, string plainAlternativeText = "")
        {
            BodyType = BodyType.HTML;
            SendType = Setting.GlobalConst.SendTypes.HTML;
            Sender = sender;
            Recipients = new List<string>() { recipient};
            CCs = new List<string>(){};
            BCCs = new List<string>(){};
            Subject = subject;
            // The plain alternative is kept in BodyText alongside the HTML body.
            BodyText = plainAlternativeText;
            BodyHtmlText = bodyHtmlText;
            BodyFilePath = string.Empty;
            LimiMail = null;
            Attachments = new ObservableCollection<Attachment>();
            EmbeddedAttachments = new List<Attachment>();
        }
        #endregion
    }
}
