using braraVio.Data.Contracts;

namespace braraVio.Data.Shared
{
    public class Language : BaseWithModificationInfo, ILanguage
    {
        private int _lcid;
        private string _nativeName;
        private string _threeLetterIsoLanguageName;
        private string _twoLetterIsoLanguageName;

        #region ILanguage Members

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
