/*
 * Tests the converters and extension methods that turn the legacy client's design data into the
 * design model, and the progress events of the image list exporter. Alignment and stretch-mode
 * values are converted through both the TypeConverter entry points and static helpers. Layouts and
 * workspaces are read from a sample database opened through ApplicationClass, resolving their
 * objects in a lifetime scope of the component container. Each test that opens the client ends
 * with Quit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Core.DesigndataExport.Controller;
using braraVio.Core.DesigndataExport.Extensions;
using braraVio.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Interop.Data;
using Xunit;

namespace braraVio.Core.DesigndataExport.Tests;

public class DesigndataExportTests
{
    private static readonly string OdbFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "design.odb");

    /// <summary>The packed legacy alignment splits into the design model's horizontal and vertical one.</summary>
    [Fact]
    public void AlignmentConverter_splits_the_packed_alignment()
    {
        var converter = new AlignmentConverter();
        // One packed value carries both axes, combined with a bitwise OR; the converter extracts
        // the half that matches the requested target type.
        var rightBottom = OrgDataAlignEnum.ORGDATA_ALIGN_HORZ_RIGHT | OrgDataAlignEnum.ORGDATA_ALIGN_VERT_BOTTOM;

        Assert.Equal(HorizontalAlignment.Right, converter.ConvertTo(rightBottom, typeof(HorizontalAlignment)));
        Assert.Equal(VerticalAlignment.Bottom, converter.ConvertTo(rightBottom, typeof(VerticalAlignment)));
        Assert.Equal(HorizontalAlignment.Center, AlignmentConverter.ToHorizontalAlignment(OrgDataAlignEnum.verticalAlignCenter | OrgDataAlignEnum.horizontalAlignCenter));
        Assert.Equal(VerticalAlignment.Center, AlignmentConverter.ToVerticalAlignment(OrgDataAlignEnum.verticalAlignCenter | OrgDataAlignEnum.horizontalAlignCenter));
        Assert.Equal(HorizontalAlignment.Stretch, AlignmentConverter.ToHorizontalAlignment((OrgDataAlignEnum)0x03));   // no horizontal kind

        // A plain int is not accepted in place of the enum, and a target other than the two
        // alignment types is unsupported.
        Assert.Throws<InvalidCastException>(() => converter.ConvertTo(2, typeof(HorizontalAlignment)));
        Assert.Throws<NotSupportedException>(() => converter.ConvertTo(rightBottom, typeof(string)));
    }

    [Fact]
    public void StretchModeConverter_maps_the_legacy_modes()
    {
        var converter = new StretchModeConverter();

        // ConvertFrom maps one legacy mode. The static ToStretchMode covers the rest: the two
        // reset modes get their own values, while repeat and fit both fall back to None.
        Assert.Equal(StretchMode.WordWrap, converter.ConvertFrom(OrgDataStretchModeEnum.orgDataStretchModeWordWrap));
        Assert.Equal(StretchMode.Reset, StretchModeConverter.ToStretchMode(OrgDataStretchModeEnum.orgDataStretchModeResetFixed));
        Assert.Equal(StretchMode.OriginalSize, StretchModeConverter.ToStretchMode(OrgDataStretchModeEnum.orgDataStretchModeResetToOriginalSize));
        Assert.Equal(StretchMode.None, StretchModeConverter.ToStretchMode(OrgDataStretchModeEnum.orgDataStretchModeRepeat));
        Assert.Equal(StretchMode.None, StretchModeConverter.ToStretchMode(OrgDataStretchModeEnum.ORGDATA_STRETCH_FIT));

        // A string is rejected rather than parsed into a mode, and a null value throws
        // ArgumentNullException.
        Assert.Throws<InvalidCastException>(() => converter.ConvertFrom("WordWrap"));
        Assert.Throws<ArgumentNullException>(() => converter.ConvertFrom(null, null, null));
    }

    /// <summary>
    /// A layout and a workspace of the CRM client (its stand-in, over a stand-in database file) become
    /// the design model's layout frame and workspace, resolved from the program's container.
    /// </summary>
    [Fact]
    public void FromKeyStorage_reads_a_layout_and_a_workspace_of_the_client()
    {
        var application = new ApplicationClass();
        application.OpenDatabase(OdbFile, "ADMIN", "secret");
        using ILifetimeScope scope = ComponentFactory.CurrentScope.BeginLifetimeScope();

        // FromKeyStorage copies the id, name, static title, title expression, default height and
        // visibility flag from the named layout.
        LayoutFrame frame = application.TableLayouts["Address"].FromKeyStorage(scope);
        Assert.Equal(new Guid("3F2504E0-4F89-41D3-9A0C-0305E82C3301"), frame.ObjectId);
        Assert.Equal("Address", frame.Name);
        Assert.Equal("Addresses", frame.StaticTitle);
        Assert.Equal("translations.L12", frame.TitleExpression);
        Assert.Equal(480, frame.DefaultHeight);
        Assert.False(frame.IsVisibleWithoutTable);

        IWorkspace workspace = application.Workspaces["Sales"].FromKeyStorage(scope);
        Assert.IsType<braraVio.Desktop.Design.Data.Model.Workspace>(workspace);
        Assert.Equal(new Guid("7C9E6679-7425-40DE-944B-E07FC1F90AE7"), workspace.ObjectId);
        Assert.Equal("Sales desk", workspace.Title);
        Assert.Equal("translations.W3", workspace.TitleExpression);
        Assert.Equal("Address.Name", workspace.ViewStateExpression);

        // A null scope is rejected with ArgumentNullException.
        Assert.Throws<ArgumentNullException>(() => application.Workspaces["Sales"].FromKeyStorage(null));
        application.Quit();
    }

    /// <summary>The image list export counts the client's image lists as its progress and writes nothing.</summary>
    [Fact]
    public async System.Threading.Tasks.Task ImageListExporter_reports_each_image_list_of_the_client()
    {
        var application = new ApplicationClass();
        application.OpenDatabase(OdbFile, "ADMIN", "secret");
        var progress = new List<string>();
        await using var exporter = new ImageListExporter("Data Source=target", application);
        // The events fire in order: one executing event with the total, one progress event per
        // image list, then one executed event, as the expected list below spells out for two
        // lists.
        exporter.EntityExecuting += (s, e) => progress.Add("executing " + e.Count);
        exporter.NotifyProgress += (s, e) => progress.Add(e.Current + "/" + e.Total);
        exporter.EntityExecuted += (s, e) => progress.Add("executed " + e.Count);

        Assert.True(await exporter.ExecuteAsync());
        Assert.Equal(new[] { "executing 2", "1/2", "2/2", "executed 2" }, progress);
        // Only ExecuteAsync runs the export; the synchronous Execute throws NotSupportedException.
        Assert.Throws<NotSupportedException>(() => exporter.Execute());
        application.Quit();
    }
}
