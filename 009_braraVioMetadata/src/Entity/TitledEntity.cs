using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Entity
{
    public abstract class TitledEntity : EntityWithProperties, ITitledEntity
    {
        private string _comment;
        private string _staticTitle;

        private string _titleExpression;
        private Guid? _titleObjectId;
        private readonly ITranslationGroup _titleTranslations;

        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        /// <value>The comment.</value>
        public string Comment
        {
            get { return _comment; }
            set { SetPropertyValue(ref _comment, value, "Comment"); }
        }

        /// <summary>
        /// Gets or sets the static title of the document. This may be null when the title has a <see cref="TitleExpression"/>(otherwise its used for the title of the document).
        /// </summary>
        /// <value>
        /// The static title of the document.
        /// </value>
        public string StaticTitle
		{
			get { return _staticTitle; }
			set { SetPropertyValue(ref _staticTitle, value, "StaticTitle"); }
		}

        /// <summary>
		/// The title usually reflects the name of the document. It may contain an expression which will be evaluated whenever the title gets used.
		/// </summary>
		/// <value>The title.</value>
		public string Title
        {
            // Order of precedence: translation for the current culture, then the static title,
            // then the entity name.
            get { return (TitleTranslations.CurrentValue ?? _staticTitle) ?? Name; }
            // Setting Title writes only the static title; translations and the expression are
            // untouched.
            set { StaticTitle = value; }
        }

        /// <summary>
		/// Gets or sets the title expression when its useful optional field where you can enter an expression which combines documents properties in order to generate a dynamic title,
		/// so you may want to have the expression <i>"@InvoiceNumber_@InvoiceDate@Currency"</i> which generates a title that has information of the document because you can combine it from multiple properties.
		/// </summary>
		/// <value>The title expression.</value>
		public string TitleExpression
        {
            get { return _titleExpression; }
            set { SetPropertyValue(ref _titleExpression, value, "TitleExpression"); }
        }

		public Guid? TitleObjectId
        {
            get { return _titleObjectId; }
            set { SetPropertyValue(ref _titleObjectId, value, "TitleObjectId"); }
        }
        /// <summary>
		/// Gets the translations for the <see cref="Title"/> of this document.<br/>
		/// Opposed to <see cref="IDataEntityWithTranslation.Translations"/> this collection gets only filled when used.
		/// </summary>
		/// <value>The Title translations.</value>
        public ITranslationGroup TitleTranslations
        {
            get
            {
                // Enumerating the group once triggers its lazy load before it is handed out.
                _titleTranslations.Any();
                return _titleTranslations;
            }
        }
        protected void LoadFromDatastore(DbContext context)
        {
            base.LoadFromDatastore<TitledEntity>(ObjectId, context);
            _titleTranslations.Clear();
            // Translations are matched by TitleObjectId, which the id constructor sets equal to
            // the entity's ObjectId.
            _titleTranslations.AddGroup(context.Set<Translation>().Where(p => p.ReferenceObjectId == TitleObjectId));
        }  
        protected async Task LoadFromDatastoreAsync(DbContext context)
        {
            await base.LoadFromDatastoreAsync<TitledEntity>(ObjectId, context);
            await LoadTranslationsAsync<TitledEntity>(context);
        }

        public virtual T LoadTranslations<T>(DbContext context)
        {
            _titleTranslations.Clear();
            _titleTranslations.AddGroup(
                context.Set<Translation>().Where(p => p.ReferenceObjectId == TitleObjectId));
            // The double cast lets derived types get themselves back fluently; T must be the
            // runtime type or a base of it.
            return (T)(object)this;
        }
        public virtual async Task<T> LoadTranslationsAsync<T>(DbContext context)
        {
            // The synchronous load runs on a pool thread with the same context, so the context
            // must not be used elsewhere meanwhile.
            await Task.Run(() => LoadTranslations<T>(context));
            return (T)(object)this;
        }
        /// <summary>
        /// Saves this instance to the specified context.
        /// </summary>
        /// <param name="context">The specified context.</param>
        public override void Save<TContext>(TContext context)

        {
            base.Save(context);
            // Without translations nothing beyond the base save is done.
            if (!_titleTranslations.Any())
                return;
            foreach (var translation in _titleTranslations.Translations)
            {
                // An existing row for the same reference and culture means update; otherwise the
                // translation is inserted.
                var transitem = context.Set<Translation>().FirstOrDefault(p => p.ReferenceObjectId == TitleObjectId && p.Culture == translation.Culture);
                context.Entry(translation).State = transitem == null ? EntityState.Added : EntityState.Modified;
            }
        }

        /// <summary>
        /// Saves the associated.
        /// </summary>
        /// <param name="context">The context.</param>
        protected override async Task SaveAssociatedAsync<TContext>(TContext context)
        {
            // The context must derive from DataContextBase, since the translation group is saved
            // through it.
            var ctx = Guard.ArgumentIsOfType<DataContextBase>(context);
            await base.SaveAssociatedAsync(ctx);
            await ctx.SaveTranslationGroupAsync(TitleTranslations.Translations);
        }

        /// <summary>
        /// Prepares the command that inserts a title translation.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <returns></returns>
        protected IDbCommand PrepareCommand(DbCommand command)
        {
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "[org].[spInsertTranslation]";
            // Only the user and reference id get values here; culture, language, legacy identifier
            // and value are typed but left for the caller to fill per row, and uniqueId returns
            // the new key.
            command.Parameters.AddRange(new SqlParameter[]{
                    new SqlParameter("@currentUser", ComponentFactory.GetService<ISecurityContext>().CurrentUser.ObjectId), 
                    new SqlParameter("@referenceObjectId", TitleTranslations.TranslationObjectId), 
                    new SqlParameter("@culture", SqlDbType.NVarChar), 
                    new SqlParameter("@isoLanguage", SqlDbType.NVarChar), 
                    new SqlParameter("@legacyIdentifier", SqlDbType.NVarChar), 
                    new SqlParameter("@value", SqlDbType.NVarChar) , 
                    new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output }});
            return command;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TitledEntity"/> class.
        /// </summary>
        protected TitledEntity()
        {
            _titleTranslations = new TranslationGroup(this, "TitleObjectId");
        }
        protected TitledEntity(Guid objectId)
            : base(objectId)
        {
            _titleTranslations = new TranslationGroup(this, "TitleObjectId");
            // The title translations share the entity's id as their reference by default.
            _titleObjectId = objectId;
        }
    }
}
