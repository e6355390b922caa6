/*
 * Models a tenant whose name must match a strict pattern and which can be written as a "Name [id]"
 * string and parsed back. Setters go through SetPropertyValue, while the permission and metadata
 * facade are resolved lazily from ComponentFactory and cached. Property groups come from the
 * facade when available, otherwise a fresh one is built and the tenant is flagged modified.
 */
using System;
using System.Text.RegularExpressions;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;
using log4net;
using Newtonsoft.Json;

namespace braraVio.Metadata.Shared
{
    [MetadataClass("BB54313A-123B-4D00-9243-55B2AA3B335D")]
    public class Tenant : BaseWithTitle, ITenant
    {
        #region Constants

        public static string DefaultTenantName { get; } = "Default";

        #endregion

        #region Fields

        public const string PropertyFormat = "Name [ObjectId]";
        /// <summary>
        /// Matches any text ending in a bracketed Guid of 32 uppercase hex digits, whose 8-4-4-4-12
        /// groups may each be followed by a hyphen.
        /// </summary>
        public const string PropertyFormatPattern = @"^.*\[{1}[0-9A-F]{8}[-]?([0-9A-F]{4}[-]?){3}[0-9A-F]{12}\]{1}$";
        /// <summary>
        /// Names start with a letter followed by 2 to 107 letters or digits, so lengths run from 3
        /// to 108: "Acme1" passes, "ab" and "1abc" fail.
        /// </summary>
        private readonly Regex _regex = new Regex(@"^[a-zA-Z]{1}[a-zA-Z0-9]{2,107}$");

        private static readonly ILog _logger = typeof(Tenant).Logger();

        private ISharedMetadataFacade _dataFacade;
        private bool _isBuiltIn;
        private Guid _masterTenantObjectId;
        private string _nameExpression;
        private Guid? _permissionObjectId;
        private int _sqlCookie;

        #endregion

        #region Constructors

        public Tenant()
        {
        }

        public Tenant(Guid objectId, string name) : base(objectId)
        {
            // Writes the backing field directly, skipping the Name setter's check, so a
            // non-matching name is stored and only IsValid reports it.
            _name = name;
        }

        public Tenant(Guid objectId, string name, bool isMaster) : this(objectId, name)
        {
            // A master tenant points at itself; others keep Guid.Empty until MasterTenantObjectId
            // is set.
            if(isMaster)
                _masterTenantObjectId = objectId;
        }

        #endregion

        #region Properties

        public string AsPropertyValue => ToPropertyValue(this);

        public string DisplayName
        {
            get
            {
                // Falls back to Name when no title is set; the setter writes through Title into
                // StaticTitle.
                return Title ?? Name;
            }
            set
            {
                Title = value;
            }
        }

        /// <summary>
        /// Excluded from JSON; built from the runtime type name, so subclasses get their own
        /// prefix, as in "Tenant." plus the id.
        /// </summary>
        [JsonIgnore]
        public override string GroupName => GetType().Name + "." + ObjectId.ToStringWithoutBraces();

        public bool IsBuiltIn
        {
            get { return _isBuiltIn; }
            protected set { SetPropertyValue(ref _isBuiltIn, value, nameof(IsBuiltIn)); }
        }

        [JsonIgnore]
        public override bool IsValid => Name != null && _regex.IsMatch(Name);

        public Guid MasterTenantObjectId
        {
            get { return _masterTenantObjectId; }
            set { SetPropertyValue(ref _masterTenantObjectId, value, nameof(MasterTenantObjectId)); }
        }

        public override string Name
        {
            get { return base.Name; }
            set
            {
                // Rejects null or any name outside the _regex pattern, such as "ab" or "A_b",
                // before the base setter runs.
                if(value == null || !_regex.IsMatch(value))
                    throw new ArgumentException("Name must be at least 3 characters, starting with a letter");
                base.Name = value;
            }
        }

        public string NameExpression
        {
            get { return _nameExpression; }
            set { SetPropertyValue(ref _nameExpression, value, nameof(NameExpression)); }
        }

        public IPermission Permission
        {
            get
            {
                // Returns null without an id and reuses a cached instance; otherwise it asks
                // ISharedSecurityContext, then ISecurityContext, and caches the result. With
                // neither service registered it returns null and tries again on the next read.
                if(!PermissionObjectId.HasValue)
                    return null;
                if(PermissionInstance != null)
                    return PermissionInstance;

                var securityContext = ComponentFactory.HasService<ISharedSecurityContext>() ? ComponentFactory.GetService<ISharedSecurityContext>() : null;
                if(securityContext == null)
                {
                    securityContext = ComponentFactory.HasService<ISecurityContext>() ? ComponentFactory.GetService<ISecurityContext>() : null;
                }
                if(securityContext == null)
                    return null;
                PermissionInstance = securityContext.GetPermission(PermissionObjectId.Value, true);
                return PermissionInstance;
            }
            set
            {
                // Sets both the instance and its id, so assigning null clears the id too. Changing
                // PermissionObjectId alone keeps any cached instance, which the getter still
                // returns.
                PermissionInstance = value;
                PermissionObjectId = value?.ObjectId;
            }
        }

        public IPermission PermissionInstance
        {
            get;
            set;
        }

        public Guid? PermissionObjectId
        {
            get { return _permissionObjectId; }
            set { SetPropertyValue(ref _permissionObjectId, value, nameof(PermissionObjectId)); }
        }

        public int SqlCookie
        {
            get { return _sqlCookie; }
            set { SetPropertyValue(ref _sqlCookie, value, nameof(SqlCookie)); }
        }

        public string Title
        {
            get
            {
                return base.Title;
            }
            set
            {
                base.StaticTitle = value;
            }
        }

        private ISharedMetadataFacade DataFacade
        {
            // Resolves the facade from ISharedMetadataContext and caches it; if that service is
            // absent the field stays null and is looked up again on the next access.
            get { return _dataFacade ?? (_dataFacade = ComponentFactory.HasService<ISharedMetadataContext>() ? ComponentFactory.GetService<ISharedMetadataContext>().SharedMetadataFacade : null); }
            set { _dataFacade = value; }
        }

        bool IDataEntityBase.IsNew => IsNew;

        #endregion

        #region Methods

        protected override IPropertyGroup LoadPropertyGroup()
        {
            // A stored group from the facade wins; with no facade or no stored group, a new one is
            // created under GroupName and the tenant is marked modified.
            var result = DataFacade?.GetPropertyGroup(ObjectId, true) ?? null;
            if(result == null)
            {
                result = new PropertyGroup(ObjectId, GroupName, false);
                IsModified = true;
            }
            return result;
        }

        public static string NameFromPropertyValue(string propertyValue)
        {
            Guard.ArgumentNotNull(propertyValue, nameof(propertyValue));

            // Exactly one '[' is accepted: "Acme [ABC]" splits into "Acme " and "ABC]", giving
            // "Acme"; zero or two brackets throw.
            var pair = propertyValue.Split('[');
            if(pair.Length != 2)
                throw new ArgumentException("Property value '" + propertyValue + "' is not a valid Tenant identifier");
            return pair[0].TrimEnd('[').Trim();
        }

        public static string ObjectIdFromPropertyValue(string propertyValue)
        {
            Guard.ArgumentNotNull(propertyValue, nameof(propertyValue));

            var pair = propertyValue.Split('[');
            if(pair.Length != 2)
                throw new ArgumentException("Property value '" + propertyValue + "' is not a valid Tenant identifier");
            // Strips the closing bracket and surrounding spaces from the second part, so "Acme
            // [ABC]" yields "ABC".
            return pair[1].TrimStart('[').TrimEnd(']').Trim();
        }

        public static string ToPropertyValue(ITenant tenant)
        {
            // Fills the template by text replacement: the name "Acme" gives "Acme [" followed by
            // the id text and "]".
            return PropertyFormat.Replace("Name", tenant.Name).Replace("ObjectId", tenant.ObjectId.ToStringWithoutBraces());
        }

        #endregion
    }
}
