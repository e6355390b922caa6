using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Threading;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using Newtonsoft.Json;

namespace braraVio.Data.Shared
{
    /// <summary>
    /// Holds the translations of one text of Owner and keeps Owner's IsModified flag in step with
    /// changes to them.
    /// </summary>
    public class TranslationGroup : ITranslationGroup
    {
        string _fallbackLanguage;
        Guid? _translationObjectId;

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        #region Construction, Initialization

        public TranslationGroup(object owner, string ownerIdProperty)
        {
            Owner = owner;
            OwnerIdProperty = ownerIdProperty;
            ((ObservableCollection<Translation>)TranslationElements).CollectionChanged += OnTranslationElementsChanged;
        }

        #endregion

        #region ITranslationGroup

        /// <summary>
        /// Determines the number of available translations.
        /// </summary>
        public int Count => Translations?.Count() ?? 0;

        /// <summary>
        /// Returns the translated string for the current thread culture
        /// </summary>
        public string CurrentValue
        {
            get
            {
                // Lookup order is exact culture name, then three-letter ISO language, then the
                // fallback language; null when none match.
                if (Translations.Any() == false) return null;

                // Uses the UI culture, not the formatting culture, of the calling thread.
                var cultureInfo = Thread.CurrentThread.CurrentUICulture;
                // Search for exact match.
                var result = Translations.FirstOrDefault(p => p.Culture == cultureInfo.Name)?.Value;
                // Search for iso language match (e.g. de-de is not available but Germany)
                if (result == null)
                {
                    // Takes the first language match, so with "de-DE" and "de-AT" stored the
                    // earlier one in the list wins.
                    result = Translations.FirstOrDefault(p => p.IsoLanguage == cultureInfo.ThreeLetterISOLanguageName)?.Value;
                    if (result == null)
                    {
                        var translation = Translations.FirstOrDefault(p => p.IsoLanguage == FallbackLanguage);
                        if (translation == null) return null;
                        result = translation.Value;
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Determines the name of the fallback language.
        /// </summary>
        public string FallbackLanguage
        {
            // The fallback is a three-letter ISO code compared with IsoLanguage; it is read once
            // and cached, with "deu" used when ComponentFactory returns null.
            get { return _fallbackLanguage ?? (_fallbackLanguage = ComponentFactory.GetValue<string>("FallbackLanguage") ?? "deu");  }
        }

        /// <summary>
        /// Determines the object implementing the group representation.
        /// </summary>
        public object Owner { get; }


        /// <summary>
        /// Determines in a generic way the name of the role ownwr having the reference id.
        /// </summary>
        public string OwnerIdProperty {get;}

        public IEnumerable<ITranslation> Translations => TranslationElements;

        /// <summary>
        /// The id of the container, referencing the requested translations.
        /// </summary>
        /// <remarks>
        /// Following conventions:
        /// 1. Property name is "xxxNameTranslationId", with "xxx" being the name of the container using the translation group.
        /// 2. If no value is found, a new id is generated.
        /// 3. Both, original and generated values are of type "Guid".
        /// </remarks>
        public Guid? TranslationObjectId
        {
            get
            {
                if (!_translationObjectId.HasValue)
                {
                    // OwnerIdProperty is looked up by reflection on Owner's runtime type; if no
                    // such property exists, a generated id is kept only in this group.
                    var ownerIdProperty = Owner.GetType().GetProperty(OwnerIdProperty);
                    if (ownerIdProperty != null)
                    {
                        _translationObjectId = ownerIdProperty.GetValue(Owner) as Guid?;
                    }

                    if (!_translationObjectId.HasValue)
                    {
                        // A new id is written back to Owner so later loads find the same
                        // translations.
                        _translationObjectId = Guid.NewGuid();
                        if (ownerIdProperty != null)
                        {
                            ownerIdProperty.SetValue(Owner, _translationObjectId);
                        }
                    }
                }
                return _translationObjectId;
            }
            set
            {
                // When Owner has the id property, the assigned value is written to Owner as well,
                // unless Owner is keyed by its own ObjectId, which it keeps.
                _translationObjectId = value;
                var ownerIdProperty = Owner.GetType().GetProperty(OwnerIdProperty);
                if (ownerIdProperty != null)
                {
                    if (OwnerIdProperty == "ObjectId")
                    {
                        _translationObjectId = ownerIdProperty.GetValue(Owner) as Guid?;
                    }
                    else
                    {
                        ownerIdProperty.SetValue(Owner, _translationObjectId);
                    }
                }
                OnPropertyChanged(nameof(TranslationObjectId));
            }
        }

        /// <summary>
        /// Sets a number of translations.
        /// </summary>
        /// <param name="translations"></param>
        public void AddGroup(IEnumerable<ITranslation> translations)
        {
            // The list is copied first so the caller's sequence is enumerated only once.
            var enumerable = translations as ITranslation[] ?? translations.ToArray();
            foreach (var translation in enumerable.ToList())
            {
                AddTranslation(translation);
            }
        }

        /// <summary>
        /// Adds a new translation object.
        /// </summary>
        /// <param name="translation"></param>
        public ITranslation AddTranslation(ITranslation translation)
        {
            // Reading TranslationObjectId may create and store a new id on Owner before the add.
            Guard.ArgumentNotNull(TranslationObjectId, nameof(TranslationObjectId));
            if (Translations.Any())
            {
                // Matching is case-sensitive here, unlike the string overload.
                var given = Translations.FirstOrDefault(p => p.Culture == translation.Culture);
                if (given != null)
                {
                    // An existing culture gets its Value updated in place; the passed object is
                    // not added, and the existing one is returned.
                    given.Value = translation.Value;
                    SetOwnerDirty();
                    return given;
                }
            }
            // The translation is rebound to this group's id, whatever it carried before.
            translation.ReferenceObjectId = TranslationObjectId.Value;
            // Throws InvalidCastException for any ITranslation that is not a Translation.
            TranslationElements.Add((Translation)translation);
            return translation;
        }

        /// <summary>
        /// Adds a new translation object based on culture and value.
        /// </summary>
        /// <param name="culture"></param>
        /// <param name="value"></param>
        public ITranslation AddTranslation(string culture, string value)
        {
            Guard.ArgumentNotNull(TranslationObjectId, nameof(TranslationObjectId));
            if (Translations.Any())
            {
                // Culture is compared ignoring case, so "de-DE" and "de-de" update the same entry.
                var given = Translations.FirstOrDefault(p => p.Culture.Equals(culture, StringComparison.OrdinalIgnoreCase));
                if (given != null)
                {
                    given.Value = value;
                    SetOwnerDirty();
                    return given;
                }
            }
            // An unknown culture name throws here before anything is added.
            var direct = new Translation(TranslationObjectId.Value, culture) { Value = value };
            TranslationElements.Add(direct);
            return direct;
        }

        /// <summary>
        /// Determins wheter translations exist.
        /// </summary>
        /// <returns></returns>
        public bool Any()
        {
            return Translations?.Any() ?? false;
        }

        public void Clear()
        {
            TranslationElements.Clear();
        }

        /// <summary>
        /// Returns the first translation item.
        /// </summary>
        /// <returns></returns>
        public ITranslation FirstOrDefault()
        {
            return Translations?.FirstOrDefault();
        }

        /// <summary>
        /// Returns the first translation item.
        /// </summary>
        /// <returns></returns>
        public ITranslation FirstOrDefault(Func<ITranslation, bool> predicate)
        {
            return Translations?.FirstOrDefault(predicate);
        }

        public IEnumerator GetEnumerator()
        {
            return TranslationElements.GetEnumerator();
        }

        /// <summary>
        /// Removes the given given translation.
        /// </summary>
        /// <param name="translation"></param>
        /// <returns></returns>
        public bool RemoveTranslation(ITranslation translation)
        {
            var t = TranslationElements.FirstOrDefault(p =>
                p.ReferenceObjectId == translation.ReferenceObjectId && p.Culture == translation.Culture);
            // Returns true when nothing matched, so the result does not show whether an item was
            // removed.
            return t == null || (TranslationElements.Remove(t));
        }

        /// <summary>
        /// Removes the given given translation.
        /// </summary>
        /// <param name="culture"></param>
        /// <returns></returns>
        public bool RemoveTranslation(string culture)
        {
            var t = TranslationElements.FirstOrDefault(p => p.Culture == culture);
            return t == null || (TranslationElements.Remove(t));
        }
        #endregion


        #region TranslationElement representation.

        /// <summary>
        /// Returns the list of translations.
        /// </summary>
        public ICollection<Translation> TranslationElements { get; set; } = new ObservableCollection<Translation>();

        void OnTranslationElementsChanged(object sender, NotifyCollectionChangedEventArgs args)
        {
            // inform owner that one element of the group has been modified.
            var ownerIsDirty = Owner.GetType().GetProperty(nameof(IDataEntityBase.IsModified));
            ownerIsDirty?.SetValue(Owner, true);

            switch (args.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    if (args.NewItems == null) break;
                    foreach (var item in args.NewItems.OfType<INotifyPropertyChanged>())
                    {
                        item.PropertyChanged += ItemOnPropertyChanged;
                    }
                    break;
                case NotifyCollectionChangedAction.Remove:
                // Clear raises Reset with no OldItems, so handlers on cleared items stay attached
                // and those items can still mark Owner modified.
                case NotifyCollectionChangedAction.Reset:
                    if (args.OldItems == null) break;
                    foreach (var item in args.OldItems.OfType<INotifyPropertyChanged>())
                    {
                        item.PropertyChanged -= ItemOnPropertyChanged;
                    }
                    break;
                case NotifyCollectionChangedAction.Replace:
                case NotifyCollectionChangedAction.Move:
                    break;
            }
        }

        void ItemOnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            var ownerIsDirty = Owner.GetType().GetProperty(nameof(IDataEntityBase.IsModified));
            ownerIsDirty?.SetValue(Owner, true);

            // The item, not the group, is passed as sender.
            PropertyChanged?.Invoke(sender, args);
        }

        #endregion

        void SetOwnerDirty()
        {
            // Only this path checks for a null Owner; the event handlers assume Owner is set.
            if (Owner == null) return;
            var ownerIsDirty = Owner.GetType().GetProperty(nameof(IDataEntityBase.IsModified));
            ownerIsDirty?.SetValue(Owner, true);
        }
    }
}
