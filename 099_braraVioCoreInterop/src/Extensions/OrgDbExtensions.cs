using System;
using System.Linq;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop.Extensions
{
    /// <summary>
    /// The object ids, expressions and permissions of the OrgDb items in the form that the exporters
    /// of the new data model read them.
    /// </summary>
    public static class OrgDbExtensions
    {
        /// <summary>
        /// An item's object id: the server hands its 16 bytes out as a BSTR (_Oid); an item without one
        /// (an empty or null _Oid) has Guid.Empty.
        /// </summary>
        public static Guid ObjectId(this Table self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Field self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Index self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Relation self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Tenant self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this PersistVar self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this CustomFunction self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this BinaryObject self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Permission self) => ToObjectId(self._Oid);

        // A user's id in its text form (Oid), as the user exporter (065) reads it.
        public static Guid ObjectId(this User self) => Guid.Parse(self.Oid);

        internal static Guid ToObjectId(string oid) => string.IsNullOrEmpty(oid) ? Guid.Empty : new Guid(oid.OidBytes());

        /// <summary>The bytes of an object id's BSTR (_Oid): each 16-bit unit holds two of them, low byte first.</summary>
        public static byte[] OidBytes(this string oid) => oid.SelectMany(c => new[] { (byte)c, (byte)(c >> 8) }).ToArray();

        // The expression text of a parser request; none when the item has no request.
        internal static string ExpressionOf(ParserRequest request) => request?.Expression;

        public static string TitleExpression(this Table self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this Index self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this Tenant self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this SumExpression self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this UserMark self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this UserMarkExpression self) => ExpressionOf(self.get_TitlePrq());

        public static string FilterExpression(this Table self) => ExpressionOf(self.get_FilterPrq());

        public static string DeletePermissionExpression(this Table self) => ExpressionOf(self.get_DeletePermissionPrq());

        public static string ReadPermissionListExpression(this Table self) => ExpressionOf(self.get_ReadPermissionListPrq());

        public static string ReadUserListExpression(this Table self) => ExpressionOf(self.get_ReadUserListPrq());

        public static string WritePermissionListExpression(this Table self) => ExpressionOf(self.get_WritePermissionListPrq());

        public static string WriteUserListExpression(this Table self) => ExpressionOf(self.get_WriteUserListPrq());

        public static string DefaultValueExpression(this Field self) => ExpressionOf(self.get_DefaultValuePrq());

        public static string SaveCheckExpression(this Field self) => ExpressionOf(self.get_SaveCheckPrq());

        public static string SaveCheckErrorMessageExpression(this Field self) => ExpressionOf(self.get_SaveCheckErrorMessagePrq());

        public static string SaveValueExpression(this Field self) => ExpressionOf(self.get_SaveValuePrq());

        public static string ParserExpression(this Index self) => ExpressionOf(self.ParserRequest);

        // The parser requests themselves, for the SQL export engine (003), which translates them.
        public static ParserRequest ReadPermissionListParserRequest(this Table self) => self.get_ReadPermissionListPrq();

        public static ParserRequest ReadUserListParserRequest(this Table self) => self.get_ReadUserListPrq();

        public static ParserRequest SaveCheckParserRequest(this Field self) => self.get_SaveCheckPrq();

        // Whether a database property or a licence of that name stands in the collection.
        public static bool Contains(this braraVio.Interop.DbServer.Properties self, string name) => self.IsItem(name);

        public static bool Contains(this Licenses self, string name) => self.IsItem(name);

        public static string ParserRequestExpression(this PersistVar self) => ExpressionOf(self.get_ParserRequest());

        public static string SumExpression(this SumExpression self) => ExpressionOf(self.get_SumPrq());

        public static string GroupByExpression(this SumExpression self) => ExpressionOf(self.get_GroupByPrq());

        public static string ConditionExpression(this SumExpression self) => ExpressionOf(self.get_ConditionPrq());

        public static string Expression(this UserMarkExpression self) => ExpressionOf(self.get_ParserRequest());

        // The permissions that guard reading and writing (and a table's deleting and inserting);
        // none where the item is not protected.
        public static Permission ReadPermission(this Database self) => self.get_ReadPermission();

        public static Permission WritePermission(this Database self) => self.get_WritePermission();

        public static Permission ReadPermission(this Table self) => self.get_ReadPermission();

        public static Permission WritePermission(this Table self) => self.get_WritePermission();

        public static Permission DeletePermission(this Table self) => self.get_DeletePermission();

        public static Permission InsertPermission(this Table self) => self.get_InsertPermission();

        public static Permission ReadPermission(this Field self) => self.get_ReadPermission();

        public static Permission WritePermission(this Field self) => self.get_WritePermission();
    }
}
