/*
 * Base entity whose title comes from a translation group, a fixed static title or the entity name,
 * in that order. Translations are held in an observable collection whose changes mark the entity
 * modified, and the translation group is built once from a copy of that collection.
 * ClearIsModified clears each translation before the properties and base state are cleared.
 */
namespace braraVio.Data.Shared {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;

    using Newtonsoft.Json;

    using braraVio.Data.Contracts;
    using braraVio.Data.Contracts.Entity;
    using braraVio.Data.Messages;

    #region Type: BaseWithTitle

    public abstract class BaseWithTitle : BaseWithProperties, ITitledEntity {
        #region Properties

        #region Members

        /// <summary>
        /// Title's setter writes here, which makes this the second choice when Title is read.
        /// </summary>
        protected String _staticTitle;
        /// <inheritdoc />
        [JsonProperty]
        public String StaticTitle { get { return _staticTitle; } set { SetPropertyValue(ref _staticTitle, value, "StaticTitle"); } }

        private ICollection<Translation> _titleTranslationInstances;
        /// <summary>
        /// While this is null, TitleObjectId reports the entity's ObjectId instead.
        /// </summary>
        protected Guid? _titleObjectId;
        /// <summary>
        /// Stays null until TitleTranslations is first read, and HasTitleTranslations checks this
        /// field, so it is false before that read even when translation instances exist. Title
        /// reads this group's CurrentValue first, then _staticTitle, then Name. Setting Title only
        /// sets StaticTitle, so that value is not what Title returns while the group has a current
        /// value.
        /// </summary>
        protected ITranslationGroup _titleTranslations;
        protected String _comment;
        protected String _titleExpression;

        #endregion

        #region Accessors

        /// <inheritdoc />
        public String Comment { get { return _comment; } set { SetPropertyValue(ref _comment, value); } }

        /// <inheritdoc />
        public Boolean HasTitleTranslations { get { return _titleTranslations != null && _titleTranslations.Any(); } }

        /// <inheritdoc />
        [JsonProperty]
        public String Title { get { return TitleTranslations.CurrentValue ?? _staticTitle ?? Name; } set { StaticTitle = value; } }

        /// <inheritdoc />
        [JsonProperty]
        public String TitleExpression { get { return _titleExpression; } set { SetPropertyValue(ref _titleExpression, value); } }

        /// <inheritdoc />
        [JsonProperty]
        public Guid? TitleObjectId { get { return _titleObjectId ?? ObjectId; } set { SetPropertyValue(ref _titleObjectId, value); } }
        /// <inheritdoc />
        [JsonIgnore]
        public ITranslationGroup TitleTranslations {
            get {
                if (_titleTranslations != null) { return _titleTranslations; }
                // The group's elements are a new ObservableCollection copied from
                // TitleTranslationInstances, so translations added to the instance collection
                // after this point do not appear in the group.
                _titleTranslations = new TranslationGroup(this, "ObjectId") {
                                                                          TranslationElements = new ObservableCollection<Translation>(TitleTranslationInstances)
                                                                      };
                return _titleTranslations;
            }
        }

        /// <inheritdoc />
        [JsonIgnore]
        public virtual ICollection<Translation> TitleTranslationInstances {
            get {
                if (_titleTranslationInstances != null) { return _titleTranslationInstances; }
                var instances = new ObservableCollection<Translation>();
                // Any add, remove or replace in the collection marks the entity modified; changes
                // inside a single translation are not seen by this handler.
                instances.CollectionChanged += (sender, args) => { IsModified = true; };
                _titleTranslationInstances = instances;
                return _titleTranslationInstances;
            }
            // An assigned collection gets no handler, so changes to it do not set IsModified.
            // Assigning null makes the next read create a fresh observable collection.
            set { _titleTranslationInstances = value; }
        }

        #endregion
        #endregion

        #region Methods

        #region Public Members

        /// <inheritdoc />
        public override void ClearIsModified() {
            // Reading the getter creates an empty collection if none exists yet.
            if (TitleTranslationInstances != null) {
                foreach (var translation in TitleTranslationInstances) { translation.ClearIsModified(); }
            }
            base.ClearIsModified();
        }

        #endregion
        #endregion

        #region Constructors and Destructors

        protected BaseWithTitle() { }
        protected BaseWithTitle(Guid objectId) : base(objectId) { }
        #endregion
    }

    #endregion
}
