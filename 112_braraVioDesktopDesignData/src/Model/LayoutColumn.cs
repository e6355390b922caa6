/*
 * A layout column entity that keeps its field, font and frame objects in step with their id
 * properties and writes itself to the database through a stored procedure. Assigning FieldElement,
 * FontElement or ContainerElement copies that object's ObjectId into the matching id property. The
 * interface-typed Field, Font and Frame properties cast incoming values to the concrete types and
 * then delegate to those setters. LoadDescendants fills the field reference and the header
 * translations from a DesignDataContext. Save and SaveAsync run the command built by
 * CreateCommand, read back the output unique id and then save the header translations, opening and
 * closing the connection themselves only when it was not already open.
 */
using Autofac.Core;
using Autofac;
using log4net;
using braraVio.Common;
using braraVio.Common.Contracts.Json;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using braraVio.Security.Contracts;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;
using TB.ComponentModel;

namespace  braraVio.Desktop.Design.Data.Model
{
    public class LayoutColumn : EntityWithProperties, ILayoutColumn
    {
        private static readonly ILog _logger = typeof(LayoutColumn).Logger();

        private FieldDescriptor _fieldElement;
        private LayoutFont _fontElement;
        private Guid? _fontObjectId;
        private LayoutFrame _containerElement;
        public LayoutFrame ContainerElement 
        {
            get { return _containerElement; }
            set 
            {
                Guard.ArgumentNotNull(value, "frame");
                SetPropertyValue(ref _containerElement, value, "ContainerElement");
                FrameObjectId = ((DataEntity)value).ObjectId;

            }
        }

        public string FontDescription 
        {
            get; set;
        }

        public int DecimalDigits 
        {
            get; set;
        }

        public string Expression 
        {
            get; set;
        }

        /// <summary>
        /// The value is cast to FieldDescriptor through Guard.ArgumentIsOfType, and null clears the
        /// field. The change notification for "Field" is raised here because the FieldElement
        /// setter raises none.
        /// </summary>
        public IFieldDescriptor Field 
        {
            get { return FieldElement; }
            set
            {
                FieldElement = value != null ? Guard.ArgumentIsOfType<FieldDescriptor>(value) : null;

                OnPropertyChanged("Field");
            }
        }

        public virtual FieldDescriptor FieldElement 
        {
            get { return _fieldElement; }
            set
            {
                _fieldElement = value;

                // Clearing the field also clears FieldObjectId, so CreateCommand sends DBNull for
                // @fieldObjectId.
                FieldObjectId = value != null ? ((DataEntity)value).ObjectId : new Guid?();
            }
        }

        public Guid? FieldObjectId 
        {
            get; set;
        }

        public int FieldLength 
        {
            get; set;
        }

        /// <summary>
        /// No notification is raised here, because the FontObjectId setter, reached through
        /// FontElement, raises "Font".
        /// </summary>
        public virtual ILayoutFont Font 
        {
            get { return FontElement; }
            set 
            {
                FontElement = value != null ? Guard.ArgumentIsOfType<LayoutFont>(value) : null;
            }
        }

        public virtual LayoutFont FontElement 
        {
            get { return _fontElement; }
            set
            {
                _fontElement = value;

                FontObjectId = value != null ? ((DataEntity)value).ObjectId : new Guid?();

            }
        }

        public Guid? FontObjectId 
        {
            get { return _fontObjectId; }
            set 
            {   
                _fontObjectId = value;

                // The change is raised as "Font" rather than "FontObjectId", so bindings on Font
                // refresh whenever the id changes, including when the id is set directly.
                OnPropertyChanged("Font");
            }
        }

        public string FontExpression 
        {
            get; set;
        }

        public ILayoutFrame Frame 
        {
            get { return ContainerElement; }
            set 
            {
                ContainerElement = value != null ? Guard.ArgumentIsOfType<LayoutFrame>(value) : null;

                OnPropertyChanged("Frame");
            }
        }

        public Guid FrameObjectId 
        {
            get; set;
        }

        public virtual string Header 
        {
            // The header falls back in order: current translation, StaticTitle, Name, then an
            // empty string. For example, with no translation, a null StaticTitle and Name
            // "Amount", the header is "Amount".
            get { return HeaderTranslations.CurrentValue ?? this.StaticTitle ?? this.Name ?? string.Empty; }
        }

        public string HeaderExpression 
        {
            get; set;
        }

        /// <summary>
        /// The group is created once in the constructor and tied to HeaderTranslationsObjectId; it
        /// is only cleared and refilled, never replaced.
        /// </summary>
        public TranslationGroup HeaderTranslations 
        {
            get; private set;
        }

        public Guid? HeaderTranslationsObjectId 
        {
            get; set;
        }

        public HorizontalAlignment HorizontalAlignment 
        {
            // The enum is stored as a short in HorizontalAlignmentValue, which is the value
            // CreateCommand sends to the database.
            get { return (HorizontalAlignment)HorizontalAlignmentValue; }
            set 
            {
                HorizontalAlignmentValue = (short)value;

                OnPropertyChanged("HorizontalAlignment");
            }
        }

        public short HorizontalAlignmentValue 
        {
            get; set;
        }

        protected override ILog Logger 
        {
            get { return _logger; }
        }

        public int Position 
        {
            get;set;
        }

        public string StaticTitle 
        {
            get; set;
        }

        public ISymbolGroup Symbols 
        {
            get; set;
        }

        public bool UseStandardFont 
        {
            get; set;
        }

        public bool UseSymbol 
        {
            get; set;
        }

        public double Width 
        {
            get; set;
        }

        protected override ILifetimeScope Scope
        {
            get { return this.MetadataInstance.Scope; }
        }

        /// <summary>
        /// Data contexts are resolved from the metadata instance's lifetime scope rather than
        /// created with new.
        /// </summary>
        protected override TContext CreateDataContext<TContext>()
        {
            return Scope.Resolve<TContext>();
        }

        internal void LoadDescendants(DesignDataContext context) 
        {
            // The FieldElement reference is loaded explicitly from the context before the
            // translations are read.
            context.Entry(this).Reference(r => r.FieldElement).Load();

            // The group is cleared first so that repeated loads do not add the same translations
            // twice. Without a HeaderTranslationsObjectId the group stays empty.
            HeaderTranslations.Clear();

            if (HeaderTranslationsObjectId.HasValue) 
            {
                HeaderTranslations.AddGroup(context.Translations
                    .Where(p => p.ReferenceObjectId == HeaderTranslationsObjectId));
            }

        }

        public override void Save<TContext>(TContext context)
        {
            // This is true only when this method opens the connection; in that case it also starts
            // and commits the transaction. On an already open connection, the command joins the
            // caller's current transaction, if there is one, and commit is left to the caller.
            bool closeOnExit = context.Database.Connection.State != ConnectionState.Open;

            try
            {
                using (var command = CreateCommand<TContext>(context))
                {
                    if (closeOnExit) 
                    {
                        context.Database.Connection.Open();
                        context.Database.BeginTransaction();
                    }

                    // This is null when no transaction is active, so the command then runs without
                    // one.
                    command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

                    command.ExecuteNonQuery();

                    // This reads the @uniqueId output parameter; a null value gives 0.
                    this.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? 0;


                    // Translations are saved only for a DesignDataContext, on the same context and
                    // after the column row is written.
                    if (context is DesignDataContext designContext)
                        designContext.SaveTranslationGroup(this.HeaderTranslations.Translations);


                    if (closeOnExit) command.Transaction?.Commit();
                }
            }
            catch(Exception) 
            {
                // This rolls back whatever transaction is current, including a caller's
                // transaction when the connection was already open.
                context.Database.CurrentTransaction?.Rollback();

                throw;
            }
            finally 
            {
                if (closeOnExit) 
                {
                    context.Database.Connection.Close();

                    // The transaction is disposed only when this method started it, after the
                    // connection it ran on is closed.
                    context.Database.CurrentTransaction?.Dispose();
                }
            }


            // This is reached only on success, because the catch block rethrows.
            IsModified = false;
        }

        /// <summary>
        /// Follows the same open, transaction, execute, translation and commit steps as Save,
        /// awaiting the open, the execute and the translation save.
        /// </summary>
        public override async Task SaveAsync<TContext>(TContext context)
        {
            
            bool closeOnExit = context.Database.Connection.State != ConnectionState.Open;

            try
            {
                using (var command = CreateCommand<TContext>(context))
                {
                    if (closeOnExit) 
                    {
                        await context.Database.Connection.OpenAsync();

                        context.Database.BeginTransaction();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

                    await command.ExecuteNonQueryAsync();

                    this.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? 0;


                    if (context is DesignDataContext designContext)
                        await designContext.SaveTranslationGroupAsync(this.HeaderTranslations.Translations);

                    if (closeOnExit) command.Transaction?.Commit();
                }
            }
            catch(Exception) 
            {
                context.Database.CurrentTransaction?.Rollback();

                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    context.Database.Connection.Close();

                    context.Database.CurrentTransaction?.Dispose();
                }
            }
        }

        /// <summary>
        /// The caller owns the returned command and must dispose it. Null values such as an
        /// unset FieldObjectId are passed as database nulls.
        /// </summary>
        private DbCommand CreateCommand<TContext>(TContext context) where TContext : DbContext
        {
            // The command is created on the context's own connection, so Save can attach the
            // context's current transaction to it.
            var command = context.Database.Connection.CreateCommand();

            command.CommandText = "[org].[spInsertLayoutColumn]";
            command.CommandType = CommandType.StoredProcedure;

            // Values are passed by name to the stored procedure. @uniqueId is an output parameter
            // that starts with the current UniqueId and is read back after the procedure runs.
            command.Parameters.AddRange(new[]
            {
                new SqlParameter("@currentUser", CurrentUser.ObjectId),
                new SqlParameter("@objectId", this.ObjectId),
                new SqlParameter("@frameObjectId", FrameObjectId),
                new SqlParameter("@position", Position),
                new SqlParameter("@name", (object)this.Name ?? DBNull.Value),
                new SqlParameter("@expression", (object)Expression ?? DBNull.Value),
                new SqlParameter("@staticTitle", (object)StaticTitle ?? DBNull.Value),
                new SqlParameter("@headerExpression", (object)HeaderExpression ?? DBNull.Value),
                new SqlParameter("@headerTranslationsObjectId", (object)HeaderTranslationsObjectId ?? DBNull.Value),
                new SqlParameter("@decimalDigits", DecimalDigits),
                new SqlParameter("@fieldObjectId", (object)FieldObjectId ?? DBNull.Value),
                new SqlParameter("@horizontalAlignment", HorizontalAlignmentValue),
                new SqlParameter("@useStandardFont", UseStandardFont),
                new SqlParameter("@useSymbol", UseSymbol),
                new SqlParameter("@fontExpression", (object)FontExpression ?? DBNull.Value),
                new SqlParameter("@fontObjectId", (object)FontObjectId ?? DBNull.Value),
                new SqlParameter("@width", Width),
                new SqlParameter("@uniqueId", UniqueId) { Direction = ParameterDirection.Output }
            });

            return command;
        }

        public override string ToString()
        {
            // For example, a column named "Amount" at position 3 gives "LayoutColumn: <guid>
            // [Amount|3]".
            return string.Format("LayoutColumn: {0} [{1}|{2}]", ObjectId, Name, Position);
        }

        public LayoutColumn() : this(Guid.NewGuid()) { }

        public LayoutColumn(Guid objectId) 
        {
            this.ObjectId = objectId;

            // The property name passed here links the translation group to the
            // HeaderTranslationsObjectId column.
            HeaderTranslations = new TranslationGroup(this, "HeaderTranslationsObjectId");
        }
    }
}
