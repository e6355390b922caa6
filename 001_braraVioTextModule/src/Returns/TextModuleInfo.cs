/*
 * Carries a selected text block's HTML text, plain text and feature-code flag back to the caller
 * as one result object.
 */
namespace braraVio.TextModule.Returns
{
    public class TextModuleInfo
    {
        public TextModuleInfo()
        {
        }

        public TextModuleInfo(string html, string plain, bool isFCValid)
        {
            HTMLText = html;
            PlainText = plain;
            IsFeatureCodeValid = isFCValid;
        }


        /// <summary>
        /// When the feature code is invalid, CreateTextModuleWindowObj stores the plain text here
        /// as well.
        /// </summary>
        public string HTMLText { get; set; }
        public string PlainText { get; set; }

        public bool IsFeatureCodeValid { get; set; }
    }
}
