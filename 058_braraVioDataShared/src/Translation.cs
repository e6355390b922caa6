/*
 * Holds one localized string for a referenced object and culture, with change tracking and change
 * notification. Every settable data property except IsModified goes through SetPropertyValue,
 * which skips unchanged values, sets IsModified and raises PropertyChanged; ClearIsModified resets
 * the flag. Setting Culture also derives IsoLanguage. The culture-taking constructors write the
 * fields directly, so a newly built instance starts unmodified and raises no events.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;

namespace braraVio.Data.Shared
{
    public class Translation : ITranslation
    {

        #region Members

        private string _culture;
        private Guid _createdBy;
        private DateTime _createdOn;
        private string _isoLanguage;
        private string _legacyIdentifier;
        private Guid? _modifiedBy;
        private DateTime? _modifiedOn;
        private Guid _referenceObjectId;
        private int _uniqueId;
        private string _value;

        #endregion


        #region INotifiyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// When no name is passed, the caller's member name is used, so SetPropertyValue reports
        /// the property whose setter called it.
        /// </summary>
        protected virtual void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion


        #region ITranslation

        /// <summary>
        /// Audit and identity members marked NonSerialized and JsonIgnore stay out of binary and
        /// JSON output; only Culture, ReferenceObjectId and Value are opted in with JsonProperty.
        /// </summary>
        [field: NonSerialized]
        [JsonIgnore]
        public Guid CreatedBy
        {
            get { return _createdBy; }
            set
            {
                SetPropertyValue(ref _createdBy, value);
            }
        }
        [field: NonSerialized]
        [JsonIgnore]
        public DateTime CreatedOn
        {
            get { return _createdOn; }
            set
            {
                SetPropertyValue(ref _createdOn, value);
            }
        }

        [JsonProperty]
        public string Culture
        {
            get { return _culture; }
            set
            {
                Guard.ArgumentNotNull(value, nameof(Culture));
                // GetCultureInfo runs before anything is stored, so an unknown culture name throws
                // CultureNotFoundException and leaves both Culture and IsoLanguage unchanged.
                var cultureInfo = CultureInfo.GetCultureInfo(value);
                SetPropertyValue(ref _culture, value);
                // IsoLanguage follows the culture, e.g. "de-DE" gives "deu";
                // TranslationGroup.CurrentValue falls back to matching on it, so it must stay in
                // step with Culture.
                IsoLanguage = cultureInfo.ThreeLetterISOLanguageName;
            }
        }

        /// <summary>
        /// Set by any effective change made through SetPropertyValue and cleared by
        /// ClearIsModified; changes to the flag itself are not announced.
        /// </summary>
        [field: NonSerialized]
        [JsonIgnore]
        public bool IsModified { get; protected set; }

        /// <summary>
        /// Assigning this directly does not touch Culture, and it has no JSON attribute, so it
        /// follows the serializer's default member handling.
        /// </summary>
        public string IsoLanguage
        {
            get { return _isoLanguage; }
            set
            {
                SetPropertyValue(ref _isoLanguage, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public string LegacyIdentifier
        {
            get { return _legacyIdentifier; }
            set
            {
                SetPropertyValue(ref _legacyIdentifier, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public Guid? ModifiedBy
        {
            get { return _modifiedBy; }
            set
            {
                SetPropertyValue(ref _modifiedBy, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public DateTime? ModifiedOn
        {
            get { return _modifiedOn; }
            set
            {
                SetPropertyValue(ref _modifiedOn, value);
            }
        }

        [JsonProperty]
        public Guid ReferenceObjectId
        {
            get { return _referenceObjectId; }
            set
            {
                SetPropertyValue(ref _referenceObjectId, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public int UniqueId
        {
            get { return _uniqueId; }
            set
            {
                SetPropertyValue(ref _uniqueId, value);
            }
        }
        [JsonProperty]
        public string Value
        {
            get { return _value; }
            set
            {
                SetPropertyValue(ref _value, value);
            }
        }
        #endregion


        #region Methods
        
        public void ClearIsModified()
        {
            IsModified = false;
        }

        #endregion


        public Translation()
        {
        }

        /// <summary>
        /// Bypasses SetPropertyValue, so no event fires and IsModified stays false; an unknown
        /// culture name still throws.
        /// </summary>
        public Translation(string culture)
        {
            _culture = culture;
            _isoLanguage = CultureInfo.GetCultureInfo(culture).ThreeLetterISOLanguageName;
        }

        public Translation(Guid referenceObjectId)
        {
            _referenceObjectId = referenceObjectId;
        }

        public Translation(Guid referenceObjectId, string culture)
        {
            _referenceObjectId = referenceObjectId;
            _culture = culture;
            _isoLanguage = CultureInfo.GetCultureInfo(culture).ThreeLetterISOLanguageName;
        }

        
        #region Redefinition

        /// <summary>
        /// Returns early when old and new are both null or the old value Equals the new one; e.g.
        /// "abc" over "abc" changes nothing, while null to "abc" assigns, flags IsModified and
        /// notifies.
        /// </summary>
        void SetPropertyValue<T>(ref T target, T value, [System.Runtime.CompilerServices.CallerMemberName] string name = null)
        {
            if (target == null)
            {
                if (value == null)
                {
                    return;
                }
            }
            else
            {
                if (target.Equals(value)) return;
            }

            target = value;
            IsModified = true;
            // Call OnPropertyChanged whenever the property is updated
            OnPropertyChanged(name);
        }

        #endregion

        public override string ToString()
        {
            // Shows at most ten characters of Value, e.g. "Hello world!" gives "Hello worl"; a
            // null Value leaves the last segment empty.
            return $"Translation: {ReferenceObjectId.ToStringWithoutBraces().ToUpperInvariant()}|{Culture}|{(Value?.Substring(0, Math.Min(10, Value.Length)))}";
        }
    }
}
