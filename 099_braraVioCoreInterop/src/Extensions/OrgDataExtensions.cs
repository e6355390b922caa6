using System;
using braraVio.Interop.Data;
using static braraVio.Core.Interop.Extensions.OrgDbExtensions;

namespace braraVio.Core.Interop.Extensions
{
    /// <summary>
    /// The object ids and expressions of the CRM client's design items (layouts, list columns,
    /// workspaces) in the form that the design-data exporters read them.
    /// </summary>
    public static class OrgDataExtensions
    {
        public static Guid ObjectId(this TableLayout self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this ListColumn self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this Workspace self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this WorkspaceGroup self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this WorkspaceColumn self) => ToObjectId(self._Oid);

        public static Guid ObjectId(this WorkspaceFrame self) => ToObjectId(self._Oid);

        public static string ParserExpression(this ListColumn self) => ExpressionOf(self.get_ParserRequest());

        public static string TitleExpression(this ListColumn self) => ExpressionOf(self.get_TitlePrq());

        public static string TitleExpression(this Workspace self) => ExpressionOf(self.get_TitlePrq());

        public static string ViewStateExpression(this Workspace self) => ExpressionOf(self.get_ViewStatePrq());
    }
}
