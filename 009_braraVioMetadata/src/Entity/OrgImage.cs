using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
	/// <summary>
	/// Represents an image in SQL Server format.
	/// </summary>
	[Table("Images")]
	public class OrgImage : DataEntityWithModificationInfo, IOrgImage
	{
		/// Caches the an instance of <see cref="ILog"/>.
		private static readonly ILog _logger = typeof(OrgImage).Logger();

		/// <summary>
		/// Gets an instance of <see cref="ILog"/> associated with the
		/// current class.
		/// </summary>
		/// <value>
		///   An instance of <see cref="ILog"/> associated with the
		///   current class.
		/// </value>
		protected override ILog Logger
		{
			get
			{
				return _logger;
			}
		}
		
		#region Base64Data
		/// Caches an instance of <see cref="String"/>.
		private string _base64Data;

		/// Gets a Base64 encoded representation of the image.
		[NotMapped()]
		public string Base64Data
		{
			get
			{
				// The Base64 string is computed once and cached; setting ImageData clears
				// this cache, so the next read reflects the new image.
				if (_base64Data == null)
				{
					// A null ImageData yields an empty string rather than null, so callers always
					// get a non-null value.
					_base64Data = ImageData == null
										? string.Empty
										: Convert.ToBase64String(ImageData);
				}
				return _base64Data;
			}
			set
			{
				// Null or empty input stores null image data, which also resets ImageSize to 0;
				// malformed Base64 throws FormatException.
				ImageData = string.IsNullOrEmpty(value)
								? null
								: Convert.FromBase64String(value);
			}
		}
		#endregion Base64Data

		#region Extension

		private string _extension;

		/// <summary>
		/// Gets or sets the image extension.
		/// </summary>
		/// <value>A string containing the image extension.</value>
		[Column("Extension")]
		public string Extension
		{
			get { return _extension; }
			set { SetPropertyValue(ref _extension, value); }
		}
		#endregion Extension

		#region ImageData

		private byte[] _imageData;
		/// <summary>
		/// Gets or sets the image bits.
		/// </summary>
		/// <value>An <see cref="Array"/> containing the raw data of the image.</value>
		[Column("ImageData")]
		public byte[] ImageData
		{
			get { return _imageData; }
			set
			{
				SetPropertyValue(ref _imageData, value);
				_base64Data = null;
				// ImageSize is kept in step with the byte array length, e.g. a 2048-byte array
				// sets ImageSize to 2048, and null sets it to 0.
				ImageSize = value != null ? value.Length : 0;
			}
		}
		#endregion ImageData

		#region ImageSize

		private int _imageSize;

		/// <summary>
		/// Gets or sets the size of the image.
		/// </summary>
		/// <value>An <see cref="int"/> containing the amount of bytes used by the image.</value>
		[Column("ImageSize")]
		public int ImageSize
		{
			get { return _imageSize; }
			set { SetPropertyValue(ref _imageSize, value); }
		}
		#endregion ImageSize

		#region ImageType

		[NotMapped]
		public ImageType ImageType
		{
			// ImageType is a view over the mapped short column; only ImageTypeValue is persisted.
			get { return (ImageType)ImageTypeValue; }
			set { ImageTypeValue = (short)value; }
		}
		
		private short _imageTypeValue;
		/// <summary>
		/// Gets or sets the type of the image.
		/// </summary>
		/// <value>A <see cref="ImageType"/> value containing the type of image represented here.</value>
		[Column("ImageType")]
		public short ImageTypeValue
		{
			get { return _imageTypeValue; }
			set
			{
				SetPropertyValue(ref _imageTypeValue, value);
				// Raised by hand because ImageType has no backing field of its own and would
				// otherwise never notify its listeners.
				OnPropertyChanged("ImageType");
			}
		}
		#endregion ImageType

		/// <summary>
		/// Gets the <see cref="ImageType"/> value associated with the provided
		/// name extension.
		/// </summary>
		/// <param name="extension">The name extension.</param>
		/// <returns>A <see cref="ImageType"/> value corresponding to the provided name extension.</returns>
		public static ImageType GetImageTypeFromExtension(string extension)
		{
			// Matching is case-insensitive and expects the extension without a leading dot, so
			// ".png" maps to Undefined; a null extension throws.
			switch(extension.ToLowerInvariant())
			{
				case "gif":
                    return ImageType.Gif;
				case "jpg":
				case "jpeg":
                    return ImageType.Jpeg;
				case "bmp":
                    return ImageType.Bitmap;
				case "ico":
				case "icon":
                    return ImageType.Icon;
                case "png":
                    return ImageType.Png;
				default:
                    return ImageType.Undefined;
			}
		}

        #region Save + SaveAsync<TContext>

        /// <summary>
        /// Saves the current image to the storage defined by the 
        /// parent <see cref="IContextBase.ConnectionString"/>.
        /// </summary>
        public virtual void Save()
        {
            try
            {
                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // When a transaction is already open on the context, the caller owns it, so
                    // this method saves without committing or rolling back.
                    if (context.Database.CurrentTransaction != null)
                    {
                        Save(context);
                        context.SaveChanges();
                    }
                    else
                    {
                        using (var transaction = context.Database.BeginTransaction())
                        {
                            try
                            {
                                Save(context);
                                context.SaveChanges();
                                transaction.Commit();
                            }
                            catch
                            {
                                // IsModified is set back to true because Save(context) cleared it
                                // before the failed write, so the entity is still reported as
                                // unsaved.
                                transaction.Rollback();
                                IsModified = true;
                                throw;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and then rethrown unchanged, so callers still see the original
                // exception.
                Logger.Error(ex);
                throw;
            }
        }

        /// <summary> Saves the current image to storage. </summary>
        /// <remarks>
        /// Will create a new row or update the existing row, depending on the 
        /// value of the <see cref="DataEntityBase.UniqueId"/> property.
        /// </remarks>
        public override void Save<TContext>(TContext context)
        {
            // A UniqueId of 0 means the row has never been stored; otherwise only a modified
            // entity is written back.
            context.Entry(this).State = UniqueId == 0
                                            ? EntityState.Added
                                            : IsModified
                                                ? EntityState.Modified
                                                : EntityState.Unchanged;

            // Cleared here, before SaveChanges runs; callers that can fail afterwards must restore
            // it.
            IsModified = false;
        }

        /// <summary> Saves the current image to storage. </summary>
        public override async Task SaveAsync<TContext>(TContext context)
        {
            // The connection is closed afterwards only if this method opened it, so a connection
            // the caller already opened stays open.
            var mustCloseConnection = context.Database.Connection.State != ConnectionState.Open;

            try
            {
                var command = context.Database.Connection.CreateCommand();
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertImage]";
                command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
                command.Parameters.Add(new SqlParameter("@name", Name));
                // The explicit VarBinary size equals ImageSize, which tracks the ImageData length.
                command.Parameters.Add(new SqlParameter("@imageData", ImageData) { SqlDbType = SqlDbType.VarBinary, Size = ImageSize });
                command.Parameters.Add(new SqlParameter("@imageType", ImageTypeValue));
                command.Parameters.Add(new SqlParameter("@imageSize", ImageSize));
                command.Parameters.Add(new SqlParameter("@extension", Extension));
                command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));

                if (mustCloseConnection)
                {
                    await context.Database.Connection.OpenAsync();
                }

                // The command joins the context's open transaction when there is one, so it
                // commits or rolls back with the other changes.
                command.Transaction = (context.Database.CurrentTransaction?.UnderlyingTransaction);
                await command.ExecuteNonQueryAsync();
            }
            finally
            {
                if (mustCloseConnection)
                {
                    context.Database.Connection.Close();
                }
            }
        }
        #endregion Save + SaveAsync<TContext>

        /// <summary> Creates a new instance of the <see cref="OrgImage"/>. </summary>
        public OrgImage()
		{}

        /// <summary> Creates a new instance of the <see cref="OrgImage"/>. </summary>
        /// <param name="objectId">The globally unique identifier of the <see cref="OrgImage"/>.</param>
        /// <remarks>The provided <paramref name="objectId"/> can be empty.</remarks>
        public OrgImage(Guid objectId)
		{
			ObjectId = objectId;
			// Reset after setting ObjectId so that a freshly built instance does not count as
			// changed.
			IsModified = false;
		}

        /// <inheritdoc />
        protected override TContext CreateDataContext<TContext>()
        {
            // The data context is resolved from the Autofac scope with the metadata instance's
            // connection string as its string constructor argument.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), ((IContextReference)MetadataInstance).ConnectionString));
        }

        /// <inheritdoc />
        protected override ILifetimeScope Scope
        {
            get { return ((IContextBase)this.MetadataInstance).Scope; }
        }
    }
}
