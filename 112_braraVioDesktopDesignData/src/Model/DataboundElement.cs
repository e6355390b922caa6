using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Threading.Tasks;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

using FieldDescriptor = braraVio.Metadata.Entity.FieldDescriptor;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// Represents a databound element part of a layout
	/// </summary>
	public abstract class DataboundElement : LayoutElement, IDataboundElement
	{
		#region private field descriptor data backing fields

		private FieldDescriptor _fieldElement;
		private Guid? _fieldObjectId;

		#endregion

		#region properties

		/// <summary>
		/// Gets the <see cref="IDataboundElement.DatabaseField"/>
		/// </summary>
		[NotMapped]
		public string DatabaseField => Field?.Name;

		/// <summary>
		/// Gets the <see cref="IDataboundElement.DataType"/>
		/// </summary>
		[NotMapped]
		public PropertyType DataType
		{
			get => _dataTypeValue.HasValue ? (PropertyType)_dataTypeValue.Value : PropertyType.Varchar;
			set
			{
				DataTypeValue = (short)value;
				OnPropertyChanged(nameof(DataType));
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="IDataboundElement.DataType"/> value as <see cref="short"/> as persisted in the datastore
		/// </summary>
		[Column(nameof(DataType))]
		internal short? DataTypeValue
		{
			get => _dataTypeValue;
			set => SetPropertyValue(ref _dataTypeValue, value, nameof(DataTypeValue));
		}

		/// <summary>
		/// Gets or sets the <see cref="IDataboundElement.Field"/>
		/// </summary>
		[NotMapped]
		public IFieldDescriptor Field
		{
			get => FieldElement;
			set => FieldElement = Guard.ArgumentIsOfType<FieldDescriptor>(value);
		}

		/// <summary>
		/// Gets or sets the <see cref="IDataboundElement.Field"/> value as <see cref="FieldDescriptor"/> as persisted in the datastore
		/// </summary>
		[ForeignKey(nameof(FieldObjectId))]
		internal virtual FieldDescriptor FieldElement
		{
			get => _fieldElement;
			set
			{
				_fieldElement = value;
				_fieldObjectId = value?.ObjectId;
				OnPropertyChanged(nameof(Field));
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="IDataboundElement.FieldObjectId"/>
		/// </summary>
		public Guid? FieldObjectId
		{
			get => _fieldObjectId;
			set
			{
				SetPropertyValue(ref _fieldObjectId, value, nameof(FieldObjectId));
				OnPropertyChanged(nameof(Field));
			}
		}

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
					new SqlParameter("@fieldObjectId", (object)FieldObjectId ?? DBNull.Value),
					new SqlParameter("@dataType", (object)DataTypeValue ?? DBNull.Value)
				});

			return command;
		}

		#endregion

		#region DataEntityBase members

		/// <summary>
		/// Synchronously loads this <see cref="DataEntity"/> from the datastore
		/// </summary>
		/// <param name="objectId">The object identifier of the entity to be loaded</param>
		/// <param name="context">The <see cref="DesignDataContext"/></param>
		/// <param name="recursive">A flag indicating whether the <see cref="DataEntity"/> should be loaded recursive</param>
		/// <returns>The current object instance</returns>
		protected override T LoadFromDatastore<T>(Guid objectId, DbContext context, bool recursive = false)
		{
			ObjectId = objectId;

			context.Entry(this).State = System.Data.Entity.EntityState.Unchanged;
			context.Entry(this).Reload();
			context.Entry(this).Reference(font => font.FontElement).Load();
			context.Entry(this).Reference(symbol => symbol.SymbolElement).Load();
			context.Entry(this).Reference(r => r.FieldElement).Load();

			InternalDataProperties?.Dispose();
			InternalDataProperties = null;

			Translations.Clear();
			TooltipTranslations.Clear();

			using (var claimsDataContext = new DesignDataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString))
			{
				if (TranslationsObjectId.HasValue)
				{
					Translations.AddGroup(
						claimsDataContext.Set<Translation>().Where(p => p.ReferenceObjectId == TranslationsObjectId)
					);
				}

				if (TooltipTranslationsObjectId.HasValue)
				{
					TooltipTranslations.AddGroup(
						claimsDataContext.Set<Translation>().Where(p => p.ReferenceObjectId == TooltipTranslationsObjectId)
					);
				}
			}

			return (T)(object)this;
		}

		/// <summary>
		/// Asynchronously loads this <see cref="DataEntity"/> from the datastore
		/// </summary>
		/// <param name="objectId">The object identifier of the entity to be loaded</param>
		/// <param name="recursive">A flag indicating whether the <see cref="DataEntity"/> should be loaded recursive</param>
		/// <returns>The current object instance</returns>
		protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, bool recursive = false)
		{
			using (var context = CreateSafeDataContext<DesignDataContext>())
			{
				return await LoadFromDatastoreAsync<T>(objectId, context, recursive);
			}
		}

		/// <summary>
		/// Asynchronously loads this <see cref="DataEntity"/> from the datastore
		/// </summary>
		/// <param name="objectId">The object identifier of the entity to be loaded</param>
		/// <param name="context">The <see cref="DesignDataContext"/></param>
		/// <param name="recursive">A flag indicating whether the <see cref="DataEntity"/> should be loaded recursive</param>
		/// <returns>The current object instance</returns>
		protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context, bool recursive = false)
		{
			ObjectId = objectId;

			context.Entry(this).State = System.Data.Entity.EntityState.Unchanged;
			await context.Entry(this).ReloadAsync();
			await context.Entry(this).Reference(font => font.FontElement).LoadAsync();
			await context.Entry(this).Reference(symbol => symbol.SymbolElement).LoadAsync();
			await context.Entry(this).Reference(r => r.FieldElement).LoadAsync();

			InternalDataProperties?.Dispose();
			InternalDataProperties = null;

			Translations.Clear();
			TooltipTranslations.Clear();

			using (var claimsDataContext = new DesignDataContext(ComponentFactory.GetService<IMetadataContext>().ConnectionString))
			{
				if (TranslationsObjectId.HasValue)
				{
					Translations.AddGroup(
						claimsDataContext.Set<Translation>().Where(p => p.ReferenceObjectId == TranslationsObjectId)
					);
				}

				if (TooltipTranslationsObjectId.HasValue)
				{
					TooltipTranslations.AddGroup(
						claimsDataContext.Set<Translation>().Where(p => p.ReferenceObjectId == TooltipTranslationsObjectId)
					);
				}
			}

			return (T)(object)this;
		}

		#endregion

		#region private

		private short? _dataTypeValue = (short)PropertyType.Varchar;

		#endregion

		#region constructors

		/// <summary>Initializes a new instance of this <see cref="DataboundElement"/> class</summary>
		/// <param name="objectId">The object identifier of this instance</param>
		protected DataboundElement(Guid objectId) : base(objectId)
		{
		}

		#endregion
	}
}
