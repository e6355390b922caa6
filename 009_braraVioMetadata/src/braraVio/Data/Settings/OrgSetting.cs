using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Entity;
using log4net;

namespace braraVio.Data.Settings
{
	/// <summary>
	/// Настройка компонента приложения
	/// </summary>
	/// <remarks>
	/// <para>
	/// Имеет два основных свойства - NSpace определяет пространство имен (раздел) настроек, Name - имя настроек.
	/// </para>
	/// <h1>Опасно!</h1>
	/// Настроек, хранящихся в этом классе, может быть очень много, соответственно, при старте сервиса
	/// выгружать их не следует. Нужно выгружать только те настройки, которые необходимы и только в тот
	/// момент, когда это необходимо.
	/// </remarks>
	[Table("Settings")]
	public class OrgSetting :
		DataEntityWithModificationInfo
		, braraVio.Common.Contracts.Configuration.IOrgSetting
	{
		private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof (OrgSetting));

        /// <summary>
        /// Комментарий
        /// </summary>
        public string Comment { get; set; }

        /// <summary>
        /// Изменялась ли настройка
        /// </summary>
        [NotMapped]
        public bool IsModified { get; protected set; }

	    /// <summary>
	    /// Пространство имен (можно применять пути наподобии файловых систем для использования часто используемого префикса)
	    /// </summary>
	    /// <example>
	    /// "braraVio.Security.Settings"
	    /// </example>
	    /// <example>
	    /// "braraVio\Common\Contracts"
	    /// </example>
	    /// <example>
	    /// "Settings\braraVio\Common\Contracts"
	    /// </example>
	    [Index("IX_Settings_NSpace", IsUnique = false)]
	    [Index("IX_Settings_NSpaceProperty", IsUnique = false, Order = 0)]
	    [Index("IX_Settings_UserNSpaceProperty", IsUnique = true, Order = 1)]
	    [MaxLength(255)]
	    public string NSpace { get; set; }

	    /// <summary>
		/// Наименование настройки
		/// </summary>
		/// <example>
		/// "braraVio.Security.Settings.dll"
		/// </example>
        [Index("IX_Settings_NSpaceProperty", IsUnique = false, Order = 1)]
        [Index("IX_Settings_UserNSpaceProperty", IsUnique = true, Order = 2)]
        [MaxLength(100)]
        public override string Name { get; set; }

	    protected override log4net.ILog Logger
	    {
	        get { return _logger; }
	    }
	    protected override Autofac.ILifetimeScope Scope
	    {
	        get { return MetadataInstance.Scope; }
	    }

	    protected override TContext CreateDataContext<TContext>()
	    {
	        // Resolves the requested context with the metadata connection string as a typed string
	        // parameter, so a registration that reads a TypedParameter of type string, like the
	        // DataContext one in IoCModule, opens the metadata database.
	        return this.Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
	    }

	    [NotMapped]
		public Type ValueType
		{
			get
			{
				// With no type name stored the type falls back to object; an unresolvable name
				// also makes Type.GetType return null here rather than throw.
				if (!string.IsNullOrEmpty( ValueTypeName ))
				{
					var type = System.Type.GetType( ValueTypeName );
					if (type == null)
					{
						foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
						{
							type = assembly.GetType( ValueTypeName );
							if (type != null) break;
						}
					}
					return type;
				}
				return typeof( object );
			}
			set
			{
			    // A null type is rejected so ValueTypeName, which is required, never gets a null
			    // value through this setter.
			    Guard.ArgumentNotNull( value, "Value" );
				// Only FullName is stored, so Type.GetType later finds types from mscorlib or the
				// calling assembly; the getter then searches the other loaded assemblies.
				ValueTypeName = value.FullName;
			}
		}

		[Required]
		public string ValueTypeName { get; set; }

	    /// <summary>
	    /// Владелец настроек.
	    /// </summary>
	    /// <remarks>
	    /// <para>
        /// Отсутствие элемента означает пользователя Sysam
        /// </para>
	    /// </remarks>
        [ForeignKey("UserObjectId")]
        public virtual IUser User { get; set; }

        /// <summary>
        /// Идентификатор владельца настроек
        /// </summary>
	    [Index("IX_Settings_UserNSpaceProperty", IsUnique = true, Order = 0)]
        public Guid? UserObjectId { get; set; }

	    /// <summary>
		/// Значение настроек
		/// </summary>
		public string Value { get; set; }
		
		/// <summary>
		/// Always reports success without looking anything up.
		/// </summary>
		public bool Find(IUser user, string nspace)
		{
			return true;
		}

		/// <summary>
		/// Always reports success without storing anything.
		/// </summary>
		public bool Save()
		{
			return true;
		}

		/// <summary>
		/// Stages this setting on the context: added when it was never stored, else its values copied onto the stored row.
		/// </summary>
		public override void Save<TContext>(TContext context)
		{
			if (UniqueId == 0)
			{
				context.Entry(this).State = System.Data.Entity.EntityState.Added;
			}
			else if (IsModified)
			{
				var entity = context.Set<OrgSetting>().Find(ObjectId) ?? throw new braraVio.Data.Contracts.Diagnostics.EntityNotFoundException(ObjectId);
				context.Entry(entity).CurrentValues.SetValues(this);
				context.Entry(entity).State = System.Data.Entity.EntityState.Modified;
			}
			IsModified = false;
		}

		/// <summary>
		/// Every public constructor chains here, so CreatedOn is always set in UTC at construction
		/// time.
		/// </summary>
		internal OrgSetting()
		{
			CreatedOn = DateTime.UtcNow;
		}

		/// <summary>
		/// Настройки пользователя
		/// </summary>
		/// <param name="user">Пользователь или Sysam (null)</param>
		public OrgSetting(IUser user):this()
		{
			// A null user leaves UserObjectId null, which the comments treat as the Sysam owner;
			// the unique index then takes null as the user part of the key.
			UserObjectId = user?.ObjectId;
		}

		/// <param name="nspace">Пространство имен</param>
		public OrgSetting(string nspace):this()
		{
			NSpace = nspace;
		}

		public OrgSetting(string nspace, string property)
            : this()
		{
			NSpace = nspace;
			this.Name = property;
		}

		public OrgSetting(string nspace, string property, string value)
            : this()
        {
			NSpace = nspace;
			this.Name = property;
			this.Value = value;
		}

		public OrgSetting(IUser user, string nspace)
            : this()
        {
			NSpace = nspace;
            UserObjectId = user?.ObjectId;
		}

		public OrgSetting(IUser user, string nspace, string property)
            : this()
        {
			NSpace = nspace;
			Name = property;
            UserObjectId = user?.ObjectId;
		}

		public OrgSetting(IUser user, string nspace, string property, string value)
            : this()
        {
			NSpace = nspace;
			Name = property;
			Value = value;
            UserObjectId = user?.ObjectId;
		}

        public OrgSetting(IUser user, string nspace, string property, Type valueType, string value)
            : this()
        {
            NSpace = nspace;
            Name = property;
            // Assigned through the property, so a null valueType throws before Value or the owner
            // are set.
            ValueType = valueType;
			Value = value;
            UserObjectId = user?.ObjectId;
		}
	}
}
