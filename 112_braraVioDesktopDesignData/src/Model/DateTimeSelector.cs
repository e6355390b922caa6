using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.SqlClient;
using System.Threading.Tasks;

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Entity;
using braraVio.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// Represents a selector for displaying a date and/or a time, such as a calendar picker or domain-up/-down control
	/// </summary>
	public class DateTimeSelector : DataboundElement, IDateTimeSelector
	{
		#region DataboundElement / DataEntity / PersistenceBase members

		/// <summary>
		/// Gets the <see cref="Data.LayoutElement.Logger"/>
		/// </summary>
		protected override ILog Logger => _logger;

		/// <summary>
		/// Gets or sets the <see cref="IDateTimeSelector.Mode"/>
		/// </summary>
		[NotMapped]
		public DateTimeMode Mode
		{
			get => ModeValue.HasValue ? (DateTimeMode)ModeValue.Value : DateTimeMode.DateTime;
			set
			{
				ModeValue = (short)value;
				OnPropertyChanged(nameof(Mode));
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="IDateTimeSelector.Mode"/> value as <see cref="short"/> as persisted in the datastore
		/// </summary>
		[Column(nameof(Mode))]
		public short? ModeValue { get; set; }

		/// <summary>
		/// Gets the corresponding <see cref="LayoutElement.Scope"/> for managing component registrations
		/// </summary>
		[NotMapped]
		protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

		#endregion

		#region PersistenceBase members

		/// <summary>
		/// Creates the <see cref="System.Data.Common.DbCommand"/> used for storing or updating synchronously this entity in the database
		/// </summary>
		/// <param name="context">The <see cref="DbContext"/> this entity is currently connected to</param>
		/// <returns>The <see cref="System.Data.Common.DbCommand"/></returns>
		protected override System.Data.Common.DbCommand CreateCommand<TContext>(TContext context)
		{
			var command = base.CreateCommand(context);

			command.Parameters.AddRange(
				new[] {
					new SqlParameter("@mode", (object)ModeValue ?? DBNull.Value)
				});

			return command;
		}

		#endregion

		#region constructors

		/// <summary>
		/// Initializes a new instance of this <see cref="DateTimeSelector"/> class.
		/// </summary>
		public DateTimeSelector() : this(Guid.NewGuid()) {}

		/// <summary>
		/// Initializes a new instance of this <see cref="DateTimeSelector"/> class.
		/// </summary>
		/// <param name="objectId">The object identifier of this instance</param>
		public DateTimeSelector(Guid objectId) : base(objectId)
		{
			ElementType = LayoutElementType.DateTimeSelector;
		}

		/// <summary>
		/// Initializes a new instance of this <see cref="DateTimeSelector"/> class.
		/// </summary>
		/// <param name="objectId">The object identifier of this instance</param>
		/// <param name="mode">The <see cref="DateTimeMode"/> of this selector</param>
		public DateTimeSelector(Guid objectId, DateTimeMode mode) : this(objectId)
		{
			Mode = mode;
		}

		#endregion

		#region LayoutElement members

		/// <summary>
		/// Synchronously loads this <see cref="DataEntity"/> from the datastore
		/// </summary>
		/// <param name="objectId">The object identifier of the entity to be loaded</param>
		/// <param name="recursive">A flag indicating whether the <see cref="DataEntity"/> should be loaded recursive</param>
		/// <returns>The current object instance</returns>
		protected override T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
		{
			ObjectId = objectId;

			using (var context = CreateSafeDataContext<DesignDataContext>())
			{
				try
				{
					SuspendPropertyChanged = true;
					context.Database.Connection.Open();

					context.Entry(this).State = System.Data.Entity.EntityState.Unchanged;
					context.Entry(this).Reload();
					context.Entry(this).Reference(r => r.FieldElement).Load();

					base.LoadFromDatastore<DateTimeSelector>(objectId, context, recursive);
					return (T)(object)this;
				}
				finally
				{
					SuspendPropertyChanged = false;
				}
			}
		}

		/// <summary>
		/// Asynchronously loads this <see cref="DataEntity"/> from the datastore
		/// </summary>
		/// <param name="objectId">The object identifier of the entity to be loaded</param>
		/// <param name="recursive">A flag indicating whether the <see cref="DataEntity"/> should be loaded recursive</param>
		/// <returns>The current object instance</returns>
		protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false)
		{
			ObjectId = objectId;

			using (var context = CreateSafeDataContext<DesignDataContext>())
			{
				context.Entry(this).State = System.Data.Entity.EntityState.Unchanged;
				await context.Entry(this).ReloadAsync();
				await context.Entry(this).Reference(r => r.FieldElement).LoadAsync();

				await base.LoadFromDatastoreAsync<DateTimeSelector>(objectId, recursive);
				return (T)(object)this;
			}
		}

		#endregion

		#region DataEntityBase members

		/// <summary>
		/// Synchronously store this <see cref="DateTimeSelector"/> to the corresponding datastore
		/// </summary>
		/// <param name="context">The <see cref="DataEntityContext"/> context in which the entity should be stored</param>
		public override void Save<TContext>(TContext context)
		{
			Guard.ArgumentNotNull(context, nameof(DesignDataContext));

			if (UniqueId == 0)
			{
				context.Entry(this).State = System.Data.Entity.EntityState.Added;

				if (Field != null)
				{
					context.Entry(Field).State = System.Data.Entity.EntityState.Unchanged;
					context.Entry(((FieldDescriptor)Field).TableEntity).State = System.Data.Entity.EntityState.Unchanged;
				}
			}
			else if (IsModified)
			{
				context.Entry(this).State = System.Data.Entity.EntityState.Modified;

				if (Field != null)
				{
					context.Entry(Field).State = System.Data.Entity.EntityState.Unchanged;
					context.Entry(((FieldDescriptor)Field).TableEntity).State = System.Data.Entity.EntityState.Unchanged;
				}
			}

			IsModified = false;
		}

		#endregion

		#region private static fields

		private static readonly ILog _logger = typeof(DateTimeSelector).Logger();

		#endregion
	}
}
