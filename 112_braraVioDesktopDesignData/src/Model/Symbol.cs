/*
 * Symbol is an Entity Framework entity mapped to the LayoutSymbols table. It wraps an OrgImage
 * that holds the binary image data, and adds a stretch mode and a set of symbol groups. A symbol
 * is built either from an image file on disk, whose bytes are read into a newly resolved OrgImage,
 * or from an existing image. Load attaches the instance to a DesignDataContext, reloads it and
 * loads its image. Save runs Save(context) inside either the context's current transaction or its
 * own, while SaveAsync saves the image if it is modified and then inserts the row through a stored
 * procedure. StretchOption and Image are unmapped typed views over StretchOptionValue and
 * ImageElement.
 */
namespace braraVio.Desktop.Design.Data.Model
{
   using System;
   using System.Collections.Generic;
   using System.ComponentModel.DataAnnotations;
   using System.ComponentModel.DataAnnotations.Schema;
   using System.Data;
   using System.Data.Common;
   using System.Data.Entity;
   using System.Data.SqlClient;
   using System.IO;

   using System.Linq;
   using System.Threading.Tasks;

   using Autofac;

   using Newtonsoft.Json;

   using braraVio.Common.Contracts.Json;
   using braraVio.Common.Diagnostics;
   using braraVio.Common.ComponentModel;

   using braraVio.Data.Common;
   using braraVio.Data.Common.Entity;
   using braraVio.Data.Contracts.Entity;

   using braraVio.Design.Contracts.ComponentModel;

   using braraVio.Desktop.Design.Contracts;
   using braraVio.Desktop.Design.Data.Properties;

   using braraVio.Metadata;
   using braraVio.Metadata.Contracts;
   using braraVio.Metadata.Entity;

   using log4net;
   using log4net.Config;

   /// <summary>
   ///    a design-level image element
   /// </summary>
   [Table("LayoutSymbols")]
   public class Symbol : DataEntityWithModificationInfo, ISymbol
   {
      private static readonly ILog _logger = LoggerExtensions.Logger(typeof(Symbol));
      /// <summary>
      /// Backing store for the StretchMode, kept as a short so it can be persisted in the
      /// StretchOption column.
      /// </summary>
      private short _stretchOptionValue;
      /// <summary>
      /// Foreign key to the image row; SaveAsync copies it from ImageElement.ObjectId before
      /// building its command.
      /// </summary>
      private Guid _imageObjectId;
      private OrgImage _imageElement;

      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      /// public Interface
      /// 

      /// <summary>
      ///    A symbol contains an associated image element, which contains binary data
      /// </summary>
      [NotMapped]
      public object BinaryData
      {
         // Null when no image is assigned, because of the null-conditional access.
         get { return Image?.ImageData; }
      }

      /// <summary>
      ///    the collection of groups this image element belongs to
      /// </summary>
      public virtual ICollection<SymbolGroup> Groups { get; set; }

      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>();

      /// <summary>
      ///    Creates the image element of the symbol from an image file
      /// </summary>
      /// <param name="path">the path of the image file</param>
      /// <param name="stretchOption">The stretching option for the image</param>
      public void CreateFromFile(string path, StretchMode stretchOption = StretchMode.Normal)
      {
         if (!File.Exists(path))
         {
            throw new FileNotFoundException("File not found", path);
         }

         // Path.GetExtension keeps the leading dot, so "Logo.PNG" gives ".PNG", which becomes
         // "png" here; a file without an extension gives an empty string and is rejected below.
         var extension = Path.GetExtension(path)?.Replace(".", "").ToLowerInvariant();
         if (string.IsNullOrEmpty(extension))
         {
            throw new ArgumentException("The path argument must identify a valid image file, and must include a known extension");
         }

         var fileName = Path.GetFileNameWithoutExtension(path);

         try
         {
            byte[] imageData;
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
               // A byte array is indexed by int, so a file longer than int.MaxValue bytes cannot
               // be read into one; the message uses the fixed figure 2047.
               if (stream.Length > int.MaxValue)
               {
                  throw new NotSupportedException(string.Format("Images larger than {0} MBytes are not supported", 2047));
               }

               imageData = new byte[stream.Length];
               stream.Read(imageData, 0, (int)stream.Length);
            }

            // The image comes from the lifetime scope and is only filled in after the whole file
            // has been read. Errors from the existence and extension checks above are thrown
            // outside this try, so they are not logged.
            ImageElement = Scope.Resolve<OrgImage>();
            ImageElement.Name = fileName;
            ImageElement.Extension = extension;
            ImageElement.ImageData = imageData;
            ImageElement.ImageSize = imageData.Length;
            ImageElement.ImageType = OrgImage.GetImageTypeFromExtension(extension);
            Name = fileName;
            StretchOption = stretchOption;
         }
         catch (Exception ex)
         {
            _logger.Error(ex, "FAILED creating the symbol");
            throw;
         }
      }

      /// <summary>
      ///    Creates a new image element from a given IImage element
      /// </summary>
      /// <param name="image">the image from which the new image element should be created</param>
      /// <param name="name">Name of the new image element, default: name of the image</param>
      /// <param name="stretchOption">The stretching option for the image</param>
      /// <returns>a new image element</returns>
      public static ISymbol CreateFromImage(IOrgImage image, string name = null, StretchMode stretchOption = StretchMode.Normal)
      {
         Guard.ArgumentNotNull(image, "image");

         try
         {
            // The method is static and has no instance Scope, so it resolves the new Symbol from
            // ComponentFactory.CurrentScope.
            var imageElement = ComponentFactory.CurrentScope.Resolve<Symbol>();
            // The result is stored in the OrgImage-typed ImageElement, so the supplied image must
            // be the concrete OrgImage type.
            imageElement.ImageElement = Guard.ArgumentIsOfType<OrgImage>(image);
            imageElement.StretchOption = stretchOption;
            // A null or empty name falls back to the image's own name.
            imageElement.Name = string.IsNullOrEmpty(name) ? image.Name : name;

            return imageElement;
         }
         catch (Exception ex)
         {
            Symbol._logger.Error( ex, "FAILED creating the symbol");
            throw;
         }
      }

      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      public void Load(Guid objectId)
      {
         // The key is set before Attach so that the context can identify the row. Reload then
         // overwrites all mapped properties from the database, and the image reference is loaded
         // explicitly before the context is disposed.
         ObjectId = objectId;

         using (var context = CreateSafeDataContext<DesignDataContext>())
         {
            context.Set<Symbol>().Attach(this);
            context.Entry(this).Reload();
            context.Entry(this).Reference(r => r.ImageElement).Load();
         }
      }

      /// <summary>
      ///    persists the whole element
      /// </summary>
      public virtual void Save()
      {
         try
         {
            using (var context = CreateSafeDataContext<DesignDataContext>())
            {
               // When the context already runs a transaction, the changes are written inside it,
               // and committing is left to whoever began it.
               if (context.Database.CurrentTransaction != null)
               {
                  this.Save(context);
                  context.SaveChanges();
               }
               else
               {
                  using (var transaction = context.Database.BeginTransaction())
                  {
                     try
                     {
                        this.Save(context);

                        context.SaveChanges();
                        transaction.Commit();
                     }
                     catch
                     {
                        // Save(context) has already cleared IsModified, so it is set back after
                        // the rollback; otherwise a retry would not mark an existing row Modified
                        // again.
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
            _logger.Error(ex);
            throw;
         }
      }

      /// <summary>
      ///    CommitChanges persists the changes made on the DataEntity to the DataSource it was loaded from
      ///    adding a new entity with .NET 4.5.1
      ///    Only possible for entities that don't have keys generated on the server (identity) as for those the object Id will not be available on client
      /// </summary>
      public override void Save<TContext>(TContext context)
      {
         // The image is checked and saved first, because the symbol row references it through
         // ImageObjectId.
         if (ImageElement == null)
         {
            throw new InvalidOperationException(Resources.Error_SymbolImageMissing);
         }

         ImageElement.Save(context);

         // A UniqueId of 0 marks an entity that has never been stored, so it is added. A stored
         // entity is marked Modified only when it has changes, and an unchanged one is left as it
         // is.
         if (UniqueId == 0)
         {
            context.Entry(this).State = EntityState.Added;
         }
         else if (IsModified)
         {
            context.Entry(this).State = EntityState.Modified;
         }

         // The flag is cleared before the caller runs SaveChanges, so callers must restore it if
         // that call fails, as Save does.
         IsModified = false;
      }

      /// <summary>
      ///    Async version of the Save function
      /// </summary>
      public override async Task SaveAsync<TContext>(TContext context)
      {
         DbContextTransaction transaction = null;

         // Records whether the connection was closed on entry. Opening it, starting a transaction
         // and closing it in finally all happen only in that case, so a connection the caller
         // opened is left as it is.
         var mustCloseConnection = context.Database.Connection.State != ConnectionState.Open;

         try
         {
            // The command is created on the raw connection, so it does not join the context's
            // transaction by itself.
            var command = context.Database.Connection.CreateCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "[org].[spInsertLayoutSymbol]";
            command.Parameters.Add(new SqlParameter("@objectId", ((DataEntity)this).ObjectId));
            command.Parameters.Add(new SqlParameter("@name", ((DataEntity)this).Name));
            ImageObjectId = ImageElement.ObjectId;
            command.Parameters.Add(new SqlParameter("@imageObjectId", this.ImageObjectId));
            command.Parameters.Add(new SqlParameter("@stretchOption", this.StretchOptionValue));
            command.Parameters.Add(new SqlParameter("@currentUser", this.CurrentUser.ObjectId));

            if (mustCloseConnection)
            {
               await context.Database.Connection.OpenAsync();

               //Start a transaction only when not already done so
               if (context.Database.CurrentTransaction == null)
               {
                  // A transaction is started only when this method opened the connection and the
                  // context has none yet.
                  transaction = context.Database.BeginTransaction();
               }
            }

            //Save the image element
            if (ImageElement.IsModified)
               await ImageElement.SaveAsync(context);

            // Attaches the context's current transaction, whether begun here or by the caller;
            // with no transaction the command runs on its own.
            command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

            await command.ExecuteNonQueryAsync();

            transaction?.Commit();
            IsModified = false;
         }
         catch (Exception)
         {
            // Rolls back the context's current transaction on any failure, including a transaction
            // begun by the caller.
            context.Database.CurrentTransaction?.Rollback();
            throw;
         }
         finally
         {
            // The transaction is disposed and the connection closed only if this method opened it.
            if (mustCloseConnection)
            {
               transaction?.Dispose();
               context.Database.Connection.Close();
            }
         }

      }

      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      public override string ToString()
      {
         // For example, "Symbol: <ObjectId> [Logo] Normal".
         return string.Format("Symbol: {0} [{1}] {2}", ObjectId, Name, StretchOption);
      }


      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      /// <summary>
      /// Image element ctor
      /// </summary>
      public Symbol()
      {
      }

      public Symbol(Guid objectId)
      {
         ObjectId = objectId;
         // A symbol created with a known key starts unmodified, so it is not treated as changed
         // before Load fills it.
         IsModified = false;
      }

      ////////////////////////////////////////////////////////////////////////////////////////////////////////////
      /// <summary>
      ///    The stretching option for the image
      /// </summary>
      [NotMapped]
      public StretchMode StretchOption
      {
         // A plain cast, so a stored value with no named StretchMode member still comes back as
         // that number.
         get { return (StretchMode)this.StretchOptionValue; }

         set { this.StretchOptionValue = (short)value; }
      }

      /// <summary>
      ///    The short value of the StretchOption to be persisted
      /// </summary>
      [Column("StretchOption")]
      public short StretchOptionValue
      {
         get { return _stretchOptionValue; }
         set
         {
            SetPropertyValue(ref _stretchOptionValue, value, nameof(StretchOptionValue));
            // Raises the change for StretchOption as well, so bindings to either property are
            // updated.
            OnPropertyChanged(nameof(StretchOption));
         }
      }

      /// <summary>
      ///    The Image element
      /// </summary>
      [ForeignKey("ImageObjectId")]
      public OrgImage ImageElement
      {
         get
         {
             return this._imageElement;
         }
         set
         {
            SetPropertyValue(ref _imageElement, value, nameof(ImageElement));
            // Raises the change for Image too, since Image is only a typed view of this property.
            OnPropertyChanged(nameof(Image));
         }
      }

      /// <summary>
      ///    The Image element
      /// </summary>
      [NotMapped]
      public IOrgImage Image
      {
         get { return ImageElement; }
         // Null clears the image; any other value is stored in the OrgImage-typed ImageElement, so
         // it must be an OrgImage.
         set { ImageElement = value == null ? null : Guard.ArgumentIsOfType<OrgImage>(value); }
      }

      /// <summary>
      ///    The Image element foreign key
      /// </summary>
      [Column("ImageObjectId")]
      public Guid ImageObjectId
      {
         get { return _imageObjectId; }
         set
         {
            SetPropertyValue(ref _imageObjectId, value, nameof(ImageObjectId));
            OnPropertyChanged(nameof(Image));
         }
      }

      [NotMapped]
      protected override ILog Logger
      {
         get
         {
            return _logger;
         }
      }

      [NotMapped]
      protected override ILifetimeScope Scope
      {
         get
         {
            // This scope is the one used by CreateDataContext and by CreateFromFile to resolve
            // their dependencies.
            return this.MetadataInstance.Scope;
         }
      }


   }
}
