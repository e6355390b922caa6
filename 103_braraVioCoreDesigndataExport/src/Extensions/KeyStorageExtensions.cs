/*
 * Maps legacy font, table layout, workspace and workspace column objects onto design-data model
 * objects. Each overload first checks the Autofac lifetime scope, then resolves the model type
 * with typed Guid parameters, plus a name or index where needed. It then copies the legacy
 * properties across. Ids for frames, workspaces and columns come from the legacy objects, so
 * re-exporting yields the same ids; only new fonts get a fresh Guid.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Text;

using braraVio.Data.Common.Entity;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Core.Interop.Extensions;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data.Model;

using Autofac;

using OrgDataInterop = braraVio.Interop.Data;



namespace braraVio.Core.DesigndataExport.Extensions
{
    public static class KeyStorageExtensions
    {
        #region Font extension

        public static ILayoutFont FromKeyStorage(this OrgDataInterop.Font ksFont, ILayoutFont existing, bool isStandardFont, ILifetimeScope scope)
        {
            Guard.ArgumentNotNull(scope, "LifetimeScope");

            // An existing font passed in by the caller is updated in place and keeps its id. Only
            // when it is null is a new one resolved, with a random Guid and the legacy name.
            var font = existing ?? scope.Resolve<ILayoutFont>(new TypedParameter(typeof(Guid), Guid.NewGuid()), new TypedParameter(typeof(string), ksFont.Name));

            font.FontFamily = ksFont.FaceName;
            font.FontSize = (float)ksFont.Size;
            // Color.FromArgb(int) reads alpha from the top byte, so 0x000000FF gives A=0, R=0,
            // G=0, B=255. The string is the Color's ToString text, while ColorValue keeps the raw
            // integer.
            font.Color = Color.FromArgb(ksFont.Color).ToString();
            font.ColorValue = ksFont.Color;
            font.IsBold = ksFont.Bold;
            font.IsItalic = ksFont.Italic;
            font.IsUnderline = ksFont.Underline;
            font.IsStandardFont = isStandardFont;
            return font;
        }

        #endregion Font extension

        #region LayoutFrame

        public static LayoutFrame FromKeyStorage(this OrgDataInterop.TableLayout tableLayout, ILifetimeScope scope)
        {
            Guard.ArgumentNotNull(scope, "LifetimeScope");

            // The frame id is taken from the bytes of the legacy id, so it stays the same
            // across repeated exports.
            Guid oid = new Guid(tableLayout._Oid.OidBytes());
            var layoutFrame = scope.Resolve<ILayoutFrame>(new TypedParameter(typeof(Guid), oid)) as LayoutFrame;
            // The return type is the concrete LayoutFrame. If the resolved ILayoutFrame is another
            // type, the as-cast yields null and the method throws.
            if (layoutFrame == null)
            {
                throw new OrgInitializationException("FAILED creating a LayoutFrame from the Scope");
            }
            layoutFrame.DefaultHeight = tableLayout.FormDefaultHeight;
            layoutFrame.IsVisibleWithoutTable = tableLayout.Visible;
            layoutFrame.Name = tableLayout.Name;
            layoutFrame.StaticTitle = tableLayout.StaticTitle;
            layoutFrame.TitleExpression = tableLayout.TitleExpression();
            return layoutFrame;
        }

        #endregion LayoutFrame

        #region Workspace

        public static IWorkspace FromKeyStorage(this OrgDataInterop.Workspace workspace, ILifetimeScope scope)
        {
            Guard.ArgumentNotNull(scope, "LifetimeScope");

            Guid oid = workspace.ObjectId();
            var p = scope.Resolve<IWorkspace>(new TypedParameter(typeof(Guid), oid));
            p.Title = workspace.Title;
            p.TitleExpression = workspace.TitleExpression();
            p.ViewStateExpression = workspace.ViewStateExpression();
            return p;
        }

        #endregion Workspace

        #region WorkspaceColumn

        public static IWorkspaceColumn FromKeyStorage(this OrgDataInterop.WorkspaceColumn column, ILifetimeScope scope)
        {
            Guard.ArgumentNotNull(scope, "LifetimeScope");

            // The column is resolved with its id and with its ItemIndex as the Int32 parameter, so
            // its position travels with it. Only Width is copied afterwards.
            var layoutFrameColumn = scope.Resolve<IWorkspaceColumn>(new TypedParameter(typeof(Guid), column.ObjectId()), new TypedParameter(typeof(Int32), column.ItemIndex));
            layoutFrameColumn.Width = column.Width;
            return layoutFrameColumn;
        }

        #endregion WorkspaceColumn
    }
}
