/*
 * Prepares an HTML document saved by Word for sending. It reads the file, finds every img tag,
 * registers each referenced local image with the given MailBuilder as a visual, and rewrites the
 * tag's src to a cid: reference built from the image's file name. ParseWordHTMLDocument stores the
 * document path and builder in fields that ReplaceImgSrc reads when it runs as the Regex
 * replacement callback, so one instance handles one document at a time. Images with http or https
 * sources are left unchanged.
 */
using log4net;
using System;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace braraVio.Components.HTMLEMails
{
    internal class WordHTMLDocumentParser
    {
        #region private fields
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private string _htmlFolder = string.Empty;
        private string _htmlPath = string.Empty;
        /// <summary>
        /// Matches one whole img tag lazily and across line breaks, so each tag reaches
        /// ReplaceImgSrc on its own.
        /// </summary>
        private readonly Regex mrxImgTag = new Regex("<img\\s.*?src=\"(.*?)\".*?>", RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private readonly Regex mrxRpl = new Regex("src=\".*?\"", RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.Singleline);
        /// <summary>
        /// Splits a src value at its first slash: group 2 is a scheme such as http: or file:, or
        /// else the image subfolder name, and group 3 is the rest.
        /// </summary>
        private readonly Regex mrxSrc = new Regex("(src=)\"(.*?)/(.*?)\"", RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private readonly Regex mrxSrcExtern = new Regex("(src=)\"file:///(.*)\\\\(.*?)\"", RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.Singleline);
        /// <summary>
        /// Turns URL-encoded spaces back into real spaces in file paths.
        /// </summary>
        private readonly Regex mrxWeb2UNC = new Regex("%20", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
        private Limilabs.Mail.MailBuilder? _builder;
        #endregion private fields

        #region public methods
        public string ParseWordHTMLDocument(string docPath, Limilabs.Mail.MailBuilder builder)
        {
            _htmlPath = docPath;
            _builder = builder;
            string htmlContent = ReadHtmlFile();

            // The greedy pattern keeps everything up to the last backslash, e.g.
            // C:\Docs\letter.htm gives C:\Docs\.
            _htmlFolder = Regex.Match(_htmlPath, @"(.*\\)").Value;
            htmlContent = mrxImgTag.Replace(htmlContent, ReplaceImgSrc);
            _htmlPath = "";
            return htmlContent;
        }
        #endregion

        #region private methods
        /// <summary>
        /// Tries to read the file up to four times, pausing one second after each of the first
        /// three failures; the fourth failure is rethrown, wrapped with the same message.
        /// </summary>
        private string ReadHtmlFile()
        {
            string htmlContent = string.Empty;

            for (int i = 1; ; i++)
            {
                try
                {
                    htmlContent = GetFileContent(htmlContent);
                }
                catch (Exception ex)
                {
                    if (i == 4)
                    {
                        throw new Exception(ex.Message, ex);
                    }
                    System.Threading.Thread.Sleep(1000);
                    continue;
                }
                break;
            }

            return htmlContent;
        }

        private string GetFileContent(string htmlContent)
        {
            using (var fileStream = new FileStream(_htmlPath, FileMode.Open, FileAccess.Read))
            {
                // The file is always decoded as UTF-8, whatever charset the HTML declares.
                using (var streamReader = new StreamReader(fileStream, System.Text.Encoding.UTF8))
                {
                    htmlContent = streamReader.ReadToEnd();
                    fileStream.Close();
                    streamReader.Close();
                }
            }

            return htmlContent;
        }

        /// <summary>
        /// Ersetzt die SRC-Attribute im IMG-Tag durch die files <img ... src=...></img>
        /// alle sind im gleichen Ordner wie die htm!
        /// </summary>
        /// <param name="Match"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private string ReplaceImgSrc(Match Match)
        {
            string retVal = Match.Value;
            // <img ... src=.../...></img>
            // <img ... src=file://C:/.../1495textformate.files/image019.jpg></img>
            // <img ... src="1495textformate.files/image019.jpg"></img>

            string docMainName;
            string docSubFolderName;
            string fileType;
            string picName;

            Match = mrxSrc.Match(retVal);
            fileType = Match.Groups[2].Value;
            switch (fileType.ToLower())
            {
                // http and https links stay remote.
                case "http:":
                case "https:":
                    return retVal;

                case "file:":
                    // Quelle extern, lokale oder UNC-Datei
                    Match = mrxSrcExtern.Match(retVal);
                    docSubFolderName = Match.Groups[2].Value;
                    docSubFolderName = mrxWeb2UNC.Replace(docSubFolderName, " ");
                    docMainName = Match.Groups[3].Value;
                    docMainName = mrxWeb2UNC.Replace(docMainName, " ");
                    _builder.AddVisual(docSubFolderName + @"\" + docMainName);
                    picName = new FileInfo(docSubFolderName + @"\" + docMainName).Name;
                    break;

                default:
                    // Quelle ist im SubFolder
                    docSubFolderName = fileType;
                    // For src="letter.files/image019.jpg" in C:\Docs\letter.htm the path becomes
                    // C:\Docs\letter.files\image019.jpg, and the tag ends up with
                    // src="cid:image019.jpg".
                    docMainName = Match.Groups[3].Value;
                    string fullPic = _htmlFolder + docSubFolderName + @"\" + docMainName;
                    _builder.AddVisual(fullPic);
                    picName = new FileInfo(fullPic).Name;
                    break;
            }

            char chMarks = '"';
            string docPath = chMarks + "cid:" + picName + chMarks;
            // Replaces every src attribute in the tag with the quoted cid: reference, which uses
            // only the image's file name.
            retVal = mrxRpl.Replace(retVal, "src=" + docPath);
            return retVal;
        }
        #endregion
    }
}
