using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using log4net;
using Autofac;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// Implements a lookup list.
    /// </summary>
    [Entity(SchemaName = "Layout", NativeTypeName = "DesignLookupList")]
    public class LookupList : DataboundElement, ILookupList
    {
        private static readonly ILog _logger = typeof(LookupList).Logger();
        
        private PersistedVariable _lookupValuesElement;

        private Guid? _lookupValuesObjectId;

        private int? _stringLengthValue;
        
        /// <inheritdoc />
        [IgnoreDataMember]
        protected override ILog Logger => _logger;

        /// <inheritdoc />
        [JsonIgnore]
        [IgnoreDataMember]
        public IPersistedVariable LookupValues
        {
            get { return LookupValuesElement; }
            // Only a PersistedVariable instance is accepted, because the navigation property below
            // is typed to the concrete class; any other IPersistedVariable implementation is
            // rejected by the guard.
            set { LookupValuesElement = Guard.ArgumentIsOfType<PersistedVariable>(value); }
        }

        /// <summary>
        /// Gets or sets the persisted variable <see cref="PersistedVariable"/> which stores the lookup values.
        /// </summary>
        /// <value>Persisted variable storing the lookup values.</value>
        [DataMember]
        [JsonInclude("LookupValues")]
        [NavigationProperty(
            ForeignKey = "LookupValuesObjectId",
            ContextType = typeof(DesignDataContext),
            LoadMode = LoadModes.Async)]
        [Required]
        public PersistedVariable LookupValuesElement
        {
            get { return _lookupValuesElement; }
            set
            {
                SetPropertyValue(ref _lookupValuesElement, value);
                // The interface property LookupValues reads this field, so a change notification
                // is raised for it as well; bindings to either name stay current.
                OnPropertyChanged("LookupValues");
            }
        }

        /// <summary>
        /// Gets or sets the object id of the persisted variable which stores the lookup values.
        /// </summary>
        /// <value>Object id of the persisted variable storing the lookup values.</value>
        public Guid? LookupValuesObjectId
        {
            get { return _lookupValuesObjectId; }
            set { SetPropertyValue(ref _lookupValuesObjectId, value); }
        }

        /// <inheritdoc />
        public string StaticText
        {
            // A lookup list takes its text from the persisted variable, so static text is not
            // supported in either direction and any caller touching it gets an exception.
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }
        
        /// <inheritdoc />
        public int StringLength
        {
            // An unset length is reported as 0 through the interface, while StringLengthValue
            // keeps the difference between "not set" (null) and an explicit 0.
            get { return StringLengthValue.GetValueOrDefault(); }
            set { StringLengthValue = value; }
        }
        
        /// <summary>
        /// Gets or sets the optional string length, which defines a upper boundary for the display string.
        /// </summary>
        /// <value>Fixed string length</value>
        [Description("String length.")]
        public int? StringLengthValue
        {
            get { return _stringLengthValue; }
            set { SetPropertyValue(ref _stringLengthValue, value); }
        }
        
        /// <inheritdoc />
        protected override ILifetimeScope Scope => MetadataInstance.Scope;
        
        /// <inheritdoc />
        protected override DbCommand CreateCommand<TContext>(TContext context)
        {
            var command = base.CreateCommand(context);
            // A null StringLengthValue or LookupValuesObjectId is passed as DBNull, so the
            // parameter is still supplied when the command runs.
            command.Parameters.AddRange(new SqlParameter[]
            {
                new SqlParameter("@lookupValuesObjectId", (object)LookupValuesObjectId ?? DBNull.Value), 
                new SqlParameter("@stringLength", (object)StringLengthValue ?? DBNull.Value)
            });
            return command;
        }

        /// <inheritdoc />
        protected override T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
        {
            // The id is set before the base load so that the entity is attached and reloaded under
            // the requested key.
            ObjectId = objectId;
            using (var context = CreateSafeDataContext<DesignDataContext>())
            {
                base.LoadFromDatastore<T>(objectId, context, recursive);
                // Only the field and lookup values references are loaded here, unlike the async
                // path, which also loads the font and symbol references.
                context.Entry(this).Reference(r => r.FieldElement).Load();
                context.Entry(this).Reference(r => r.LookupValuesElement).Load();
                return (T) (object)this;
            }
        }

        /// <inheritdoc />
        protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false)
        {
            using (var context = CreateSafeDataContext<DesignDataContext>())
            {
                return await LoadFromDatastoreAsync<T>(objectId, context, recursive);
            }
        }

        /// <inheritdoc />
        protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context, bool recursive = false)
        {
            ObjectId = objectId;
            // Marking the entity Unchanged attaches it to this context without scheduling an
            // insert or update, so ReloadAsync then overwrites its scalar values from the
            // database.
            context.Entry(this).State = EntityState.Unchanged;
            await context.Entry(this).ReloadAsync();
            await context.Entry(this).Reference(font => font.FontElement).LoadAsync();
            await context.Entry(this).Reference(symbol => symbol.SymbolElement).LoadAsync();
            await context.Entry(this).Reference(r => r.FieldElement).LoadAsync();
            // The references are loaded one after another on the same context, because one context
            // does not support overlapping asynchronous operations.
            await context.Entry(this).Reference(r => r.LookupValuesElement).LoadAsync();
            // Dispose the internal data properties collection, if it was used before.
            (InternalDataProperties as IDisposable)?.Dispose();
            // A new data-properties collection is bound to the context passed in, so it lives only
            // as long as the caller keeps that context open.
            InternalDataProperties = new OrgDataProperties(objectId, context);
            // Translation collections never gets disposed - as the current design is that multiple designs may share
            // the same collection instance.
            Translations.Clear();
            TooltipTranslations.Clear();
            // Translations are read through a separate context on the metadata connection, so
            // their lifetime does not depend on the caller's context.
            using (var translationContext = new DesignDataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString))
            {
                // When there is no translations id, the collection is left empty after the Clear
                // above.
                if (TranslationsObjectId.HasValue)
                {
                    Translations.AddGroup(translationContext.Set<Translation>().Where(p => p.ReferenceObjectId == TranslationsObjectId));
                }
                if (TooltipTranslationsObjectId.HasValue)
                {
                    TooltipTranslations.AddGroup(translationContext.Set<Translation>().Where(p => p.ReferenceObjectId == TooltipTranslationsObjectId));
                }
            }
            return (T) (object)this;
        }
        
        /// <inheritdoc />
        public override string ToString()
        {
            return String.Format("LookupList: {0} [{1}]", ObjectId, Name);
        }

        /// <summary>
        /// Creates a new lookup list with a new unique object Id.
        /// </summary>
        public LookupList()
            : this(Guid.NewGuid())
        {
        }

        /// <summary>
        /// Initializes a new lookup list instance.
        /// </summary>
        /// <param name="objectId">Unique identifier of the new lookup list.</param>
        public LookupList(Guid objectId)
            : base(objectId)
        {
            ElementType = LayoutElementType.LookupList;
        }
    }
}
