/*
 * Converts database tables and fields from the interop layer into metadata descriptors. It copies
 * names, options and expressions and marks each descriptor with an imported comment. Reads that
 * can throw are wrapped, so a failure leaves the descriptor's defaults in place instead of
 * aborting the conversion.
 */
using System;
using System.Linq;
using System.Reflection;
using braraVio.Core.Interop.Extensions;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using PropertyType = braraVio.Data.Contracts.ComponentModel.PropertyType;

namespace braraVio.Core.MetadataExport.DataExtensions
{
    public static class MetadataExtensions
    {
        /// <summary>
        /// The comment is the table name plus a fixed suffix, so "Orders" becomes "Orders (Imported
        /// from ODB)". The multitenancy value is cast directly, so the two enums must keep matching
        /// numeric values.
        /// </summary>
        public static TableDescriptor FromOdb(this Table ksTable)
        {
            var objectId = ksTable.ObjectId();
            var name = ksTable.Name;
            var result =
                new TableDescriptor(objectId, name)
                {
                    Comment = string.Concat(ksTable.Name, " (Imported from ODB)"),
                    MultiTenancyOptions = (braraVio.Data.Contracts.ComponentModel.MultiTenancyOptions)ksTable.MultitenancyOptions,

                    StaticTitle = ksTable.StaticTitle,
                    TitleExpression = ksTable.TitleExpression(),

                    DeletePermissionExpression = ksTable.DeletePermissionExpression(),
                    FilterExpression = ksTable.FilterExpression()
                };

            // If reading SqlName throws, the plain table name is used instead.
            try {
                result.SqlName = ksTable.SqlName;
            } catch {
                result.SqlName = name; //compatilibility
            }

            // All four reads share one try, so an exception at one read leaves that expression and
            // every later one in the block unset.
            try {
                result.ReadPermissionListExpression = ksTable.ReadPermissionListExpression();
                result.ReadUserListExpression = ksTable.ReadUserListExpression();
                result.WritePermissionListExpression = ksTable.WritePermissionListExpression();
                result.WriteUserListExpression = ksTable.WriteUserListExpression();
            } catch { /* Compatibility */ }

            return result;
        }
        
        /// <summary>
        /// tableObjectId links the descriptor to its owning table. The field type is cast straight
        /// to PropertyType, so both enums must share numeric values.
        /// </summary>
        public static IFieldDescriptor FromOdb(this Field ksField, Guid tableObjectId)
        {
            var objectId = ksField.ObjectId();
            var name = ksField.Name;

            var result =
                new FieldDescriptor(objectId)
                {
                    TableObjectId = tableObjectId,
                    Name = ksField.Name,
                    SqlName = ksField.SqlName ?? ksField.Name,
                    ValueType = (PropertyType)ksField.Type,
                    Comment = string.Concat(name, " - Imported from ODB"),
                    IsDocument = ksField.Type == OrgDbFieldTypesEnum.OrgDbFieldTypesEnum_Document,
                    IsNoInput = ksField.NoInput,
                    IsNoUpdate = ksField.NoUpdate,
                    Position = ksField.ItemIndex
                };
            
            // Only variable-length character fields get a string length; fields of any other type
            // leave it at its default.
            if (result.ValueType == PropertyType.CharVar)
                result.StringLength = ksField.StringLength;

            // As with tables, the first read that fails leaves that expression and the ones after
            // it unset.
            try {
                result.DefaultValueExpression = ksField.DefaultValueExpression();
                result.SaveCheckErrorMessageExpression = ksField.SaveCheckErrorMessageExpression();
                result.SaveCheckExpression = ksField.SaveCheckExpression();
                result.SaveValueExpression = ksField.SaveValueExpression();                
            } catch {
                /* Compatibility */
            }

            var ksValues = ksField.LookupValues;

            // Reflection with NonPublic flags lets LookupObjectId be written even when its setter
            // is not public. The value is set only when the field has lookup values and the
            // property is found.
            var prop = typeof(FieldDescriptor).GetProperty(nameof(FieldDescriptor.LookupObjectId), BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
            if (ksValues != null) {
                if (prop != null)
                    prop.SetValue(result, ksValues.ObjectId());
            }
            
            return result;
        }
    }
}
