/*
 * Describes a language by LCID, native name and ISO codes, with each setter raising change
 * notification through the shared base. Default is one static instance built by the property
 * initializer, so any write to its properties is seen by every caller that reads Language.Default.
 */
using braraVio.Data.Contracts;

namespace braraVio.Data.Shared
{
    public class Language : BaseWithModificationInfo, ILanguage
    {
        private int _lcid;
        private string _nativeName;
        private string _threeLetterIsoLanguageName;
        private string _twoLetterIsoLanguageName;

        /// <summary>
        /// The default language of the CRM data: German, the fallback culture ("deu") of the translations.
        /// </summary>
        public static Language Default { get; } = new Language
        {
            Lcid = 1031,
            NativeName = "Deutsch",
            ThreeLetterIsoLanguageName = "deu",
            TwoLetterIsoLanguageName = "de"
        };

        #region ILanguage Members

        /// <summary>
        /// The setters compare before storing, so assigning the same LCID again raises no event.
        /// </summary>
        public int Lcid
        {
            get { return _lcid; }
            set { SetPropertyValue(ref _lcid, value); }
        }

        public string NativeName
        {
            get { return _nativeName; }
            set { SetPropertyValue(ref _nativeName, value); }
        }

        public string ThreeLetterIsoLanguageName
        {
            get { return _threeLetterIsoLanguageName; }
            set { SetPropertyValue(ref _threeLetterIsoLanguageName, value); }
        }

        public string TwoLetterIsoLanguageName
        {
            get { return _twoLetterIsoLanguageName; }
            set { SetPropertyValue(ref _twoLetterIsoLanguageName, value); }
        }

        #endregion
    }
}
