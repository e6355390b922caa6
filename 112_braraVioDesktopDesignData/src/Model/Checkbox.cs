/*
 * Defines a data-bound checkbox element that persists a shortcut-key flag alongside the base
 * element's columns. Loading refreshes the current instance in place from a short-lived
 * DesignDataContext and reattaches its FieldElement reference. Saving first marks the bound field
 * and its table as unchanged in the supplied context, then hands off to the base save and clears
 * IsModified.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.Diagnostics;
using Autofac;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
    public class Checkbox : DataboundElement, ICheckBox
    {
        private static readonly ILog _logger = typeof(Checkbox).Logger();
        protected override ILog Logger => _logger;

        private bool _useShortcutKey;

        [NotMapped]
        public string Text
        {
            get => TryEvaluateText(StaticText, Expression);
            set
            {
                StaticText = value;
                // The change notification for Text is raised explicitly, since the assignment
                // itself only goes to StaticText.
                OnPropertyChanged(nameof(Text));
            }
        }

        [Column("UseShortcutKey")]
        public bool UseShortcutKey
        {
            get => _useShortcutKey;
            set => SetPropertyValue(ref _useShortcutKey, value);
        }

        [NotMapped]
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        protected override DbCommand CreateCommand<TContext>(TContext context)
        {
            var command = base.CreateCommand(context);

            // append all checkbox specific parameters
            command.Parameters.Add(new SqlParameter("@useShortcutKey", UseShortcutKey));

            return command;
        }

        protected override T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
        {
            // Setting the state to Unchanged attaches this instance to the new context so Reload
            // can overwrite its values from the database; the context is disposed when the method
            // returns.
            using(var context = CreateSafeDataContext<DesignDataContext>())
            {
                // reload main element
                context.Entry(this).State = EntityState.Unchanged;
                context.Entry(this).Reload();

                // re-attach any references
                context.Entry(this).Reference(r => r.FieldElement).Load();
                
                // Casting through object lets the generic return compile; a T that this instance
                // cannot convert to throws InvalidCastException.
                return (T)(object)this;
            }
        }

        protected async override Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false)
        {
            using(var context = CreateSafeDataContext<DesignDataContext>())
            {
                // reload main element
                context.Entry(this).State = EntityState.Unchanged;
                // Same attach-then-reload sequence as the synchronous load, awaiting each database
                // round trip.
                await context.Entry(this).ReloadAsync();

                // re-attach any references
                await context.Entry(this).Reference(r => r.FieldElement).LoadAsync();

                return (T)(object)this;
            }
        }

        public override void Save<TContext>(TContext context)
        {
            context.ArgumentNotNull("DesignDataContext");

            // New rows (UniqueId 0) and modified ones mark the bound field and its table entity
            // Unchanged, so Entity Framework tracks them as existing rows rather than inserting or
            // updating them together with the checkbox.
            if(UniqueId == 0 || IsModified)
            {
                if(Field != null)
                {
                    context.Entry(Field).State = EntityState.Unchanged;
                    // also set the underlying field's table descriptor to unchanged
                    if(((FieldDescriptor)Field).TableEntity != null)
                    {
                        context.Entry(((FieldDescriptor)Field).TableEntity).State = EntityState.Unchanged;
                    }
                }
            }

            base.Save(context);

            // Cleared only after base.Save returns, so an exception there leaves the element
            // flagged as modified.
            IsModified = false;
        }

        public Checkbox()
            : this(Guid.NewGuid())
        { }

        public Checkbox(Guid objectId)
            : base(objectId)
        {
            ElementType = LayoutElementType.CheckBox;
        }
    }
}
