namespace braraVio.Desktop.Design.Data.Model
{
   using System;
   using System.Collections.Generic;
  using System.ComponentModel.DataAnnotations.Schema;
   using System.Data.Common;
   using System.Data.SqlClient;
   using System.Xml.Serialization;

   using Autofac;

   using Newtonsoft.Json;

   using log4net;
   using log4net.Config;

   using braraVio.Common.Contracts;
   using braraVio.Common.Contracts.Json;
   using braraVio.Common.Diagnostics;
  using braraVio.Common.ComponentModel;
   using braraVio.Common.Data;
   using braraVio.Data.Common;
   using braraVio.Data.Common.Entity;
   using braraVio.Data.Contracts;
   using braraVio.Data.Contracts.Entity;

   using braraVio.Design.Contracts;
   using braraVio.Design.Contracts.ComponentModel;

   using braraVio.Desktop.Design.Contracts;
   using braraVio.Desktop.Design.Contracts.ComponentModel;
   using braraVio.Desktop.Design.Data;

   using braraVio.Metadata;
   using braraVio.Metadata.Contracts;

   using braraVio.Security.Contracts;

   /// <summary>
   ///    An options field like a dropdown box, available in the Windows Desktop Design Environment
   /// </summary>
   public class OptionsSelector : DataboundElement, IOptionsSelector
   {
      private static readonly ILog _logger = LoggerExtensions.Logger(typeof(LookupList));
      private braraVio.Metadata.Entity.PersistedVariable _lookupValuesElement;
      private Guid? _lookupValuesObjectId;
      private int? _stringLengthValue;
      private bool _useShortcutKey;

      /// <summary>
      ///    Use a logger for this class
      /// </summary>
      protected override ILog Logger
      {
         get
         {
            return _logger;
         }
      }

      /// <summary>
      ///    The PersistedVariable describing the lookupvalues for the element
      /// </summary>
      [NotMapped]
      public IPersistedVariable LookupValues
      {
         get
         {
            return LookupValuesElement;
         }
         set
         {
            // Only the concrete PersistedVariable entity type is accepted, because the mapped
            // navigation property below needs the entity class and not just the interface.
            LookupValuesElement = Guard.ArgumentIsOfType<braraVio.Metadata.Entity.PersistedVariable>(value);
         }
      }

      /// <summary>
      ///    The PersistedVariable describing the lookupvalues for the element
      /// </summary>
      [ForeignKey("LookupValuesObjectId")]
      public braraVio.Metadata.Entity.PersistedVariable LookupValuesElement
      {
         get
         {
            return _lookupValuesElement;
         }
         set
         {
            // Setting the navigation entity does not touch LookupValuesObjectId here. The foreign
            // key is linked to it through the ForeignKey attribute, and its setter is internal.
            SetPropertyValue(ref _lookupValuesElement, value, nameof(LookupValuesElement));
            // LookupValues is a view over this property, so bindings on the interface property are
            // told of the change as well.
            OnPropertyChanged(nameof(LookupValues));
         }
      }

      /// <summary>
      ///    The Database ObjectId corresponding to the LookupValues for the Control
      /// </summary>
      [Column("LookupValuesObjectId")]
      public Guid? LookupValuesObjectId
      {
         get
         {
            return _lookupValuesObjectId;
         }
         internal set
         {
            SetPropertyValue(ref _lookupValuesObjectId, value, nameof(LookupValuesObjectId));
         }
      }

      /// <summary>
      ///    The field length
      /// </summary>
      [NotMapped]
      public int StringLength
      {
         get
         {
            // A null stored length reads as 0, so callers of StringLength cannot tell "not set"
            // from a length of zero. Use StringLengthValue when that difference matters.
            return StringLengthValue.GetValueOrDefault();
         }
         set
         {
            // Assigning through StringLength always stores a value, including 0, and never null.
            StringLengthValue = value;
         }
      }

      /// <summary>
      ///    The field length
      /// </summary>
      [Column("StringLength")]
      public int? StringLengthValue
      {
         get
         {
            return _stringLengthValue;
         }
         set
         {
            SetPropertyValue(ref _stringLengthValue, value, nameof(StringLengthValue));
         }
      }

      /// <summary>
      ///    true: Use a shortcut key combination to display items, false: show the dropdown
      /// </summary>
      [Column("UseShortcutKey")]
      public bool UseShortcutKey
      {
         get
         {
            return _useShortcutKey;
         }
         set
         {
            SetPropertyValue(ref _useShortcutKey, value, nameof(UseShortcutKey));
         }
      }

      /// <summary>
      ///    The lifetime scope in which dependencies are resolved
      /// </summary>
      [NotMapped]
      protected override ILifetimeScope Scope
      {
         // Dependencies come from the metadata instance's scope, so that scope must be set up
         // before any resolve through this element.
         get { return MetadataInstance.Scope; }
      }

      /// <summary>
      ///    the function to create a command to persist an OptionsSelector
      /// </summary>
      /// <typeparam name="TContext">The type of data context to be used</typeparam>
      /// <param name="context">The context to be used</param>
      /// <returns>The command created</returns>
      protected override DbCommand CreateCommand<TContext>(TContext context)
      {
         var command = base.CreateCommand(context);
         // These parameters are added to those made by the base element command, so the names must
         // match the ones the persisting command expects. Null foreign key and length values are
         // passed as DBNull parameter values.
         command.Parameters.AddRange(new[]
         {
            new SqlParameter("@lookupValuesObjectId", (object)LookupValuesObjectId ?? DBNull.Value),
            new SqlParameter("@stringLength", (object)StringLengthValue ?? DBNull.Value),
            new SqlParameter("@useShortcutKey", UseShortcutKey),

         });

         return command;
      }

      ///////////////////////////////////////////////////////////////////////////////////////////////
      /// Constructors definition
      /// 

      public OptionsSelector()
      : this(Guid.NewGuid())
      {
      }

      public OptionsSelector(Guid objectId)
         : base(objectId)
      {
          //Set Element Type
         ElementType = LayoutElementType.OptionsSelector;

      }


    }
}
