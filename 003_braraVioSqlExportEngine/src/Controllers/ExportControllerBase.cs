/*
 * Base class for export controllers. It holds the source database controller passed at
 * construction and offers static helpers that map a permission type to a name prefix or to a
 * table's parser request. The helpers return an empty string or null for any permission type other
 * than User and Permission.
 */
using braraVio.Core.Interop.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Model;

namespace braraVio.SqlExport.Engine.Controllers
{
    public abstract class ExportControllerBase : ControllerBase, INotifyUserMessage
    {
        #region Properties

        public OrgDbController SourceDbController { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Replaces a null array with an empty one through the ref parameter, so callers can
        /// iterate without checking for null.
        /// </summary>
        public static void EnsureTableArray(ref Table[] tables)
        {
            if (tables == null)
                tables = new Table[] {};
        }

        public static void EnsureRelationArray(ref Relation[] relations)
        {
            if (relations == null)
                relations = new Relation[] {};
        }

        /// <summary>
        /// Only User and Permission have prefixes; every other type gets an empty string.
        /// </summary>
        public static string GetRecordPermissionsBase(PermissionTypes permissionType)
        {
            switch (permissionType)
            {
                case PermissionTypes.User:
                    return "ReadUser_";
                case PermissionTypes.Permission:
                    return "ReadPerm_";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Prefixes "__Org_"; e.g. User gives "__Org_ReadUser_", and an unmapped type gives just
        /// "__Org_".
        /// </summary>
        public static string GetRecordPermFieldBase(PermissionTypes permissionType)
        {
            return "__Org_" + GetRecordPermissionsBase(permissionType);
        }

        /// <summary>
        /// Returns null for unmapped types, so callers must check before using the request.
        /// </summary>
        public static ParserRequest GetTableRecordPermPrq(Table table, PermissionTypes permissionType)
        {
            switch (permissionType)
            {
                case PermissionTypes.User:
                    return table.ReadUserListParserRequest();
                case PermissionTypes.Permission:
                    return table.ReadPermissionListParserRequest();
                default:
                    return null;
            }
        }

        #endregion

        #region CTor

        /// <summary>
        /// The options go to ControllerBase, where they raise OptionsChanged only if they are not
        /// the default.
        /// </summary>
        protected ExportControllerBase(ExportOptionsInternal options, OrgDbController controller) : base(options)
        {
            SourceDbController = controller;
        }

        #endregion
    }
}
