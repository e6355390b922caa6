/*
 * Tests the metadata exporters: mapping a table and its fields from a sample database file into
 * descriptors, and exporting licences into a licence store. LicensingModule registers a mocked
 * store whose SaveAsync appends each licence to the static Saved list. ExportAsync clears that
 * list before every run, so a test sees only what its own export saved. Licences and databases are
 * Moq mocks, so each test hands in the licence string and entries it needs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Core.MetadataExport.DataExtensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;
using braraVio.Licensing.Contracts.Diagnostics;
using braraVio.Licensing.Shared;
using braraVio.Metadata.Shared;
using Moq;
using Xunit;
using MultiTenancyOptions = braraVio.Data.Contracts.ComponentModel.MultiTenancyOptions;
using PropertyType = braraVio.Data.Contracts.ComponentModel.PropertyType;

namespace braraVio.Core.MetadataExport.Tests;

/// <summary>
/// What the program registers beside the exporters (listed in app.config): the licence store, here
/// one that keeps what it is given.
/// </summary>
public class LicensingModule : Autofac.Module
{
    /// <summary>
    /// Static and shared by every test in the process; ExportAsync clears it before each export.
    /// </summary>
    public static readonly List<LicenseBase> Saved = new List<LicenseBase>();

    protected override void Load(ContainerBuilder builder)
    {
        var facade = new Mock<ILicensingDataFacade>();
        facade.Setup(f => f.SaveAsync(It.IsAny<LicenseBase>())).Callback<LicenseBase>(Saved.Add).Returns(Task.CompletedTask);
        // ExternallyOwned keeps the container from disposing the mock.
        builder.RegisterInstance(facade.Object).As<ILicensingDataFacade>().ExternallyOwned();
    }
}

public class MetadataExportTests
{
    private static readonly string OdbFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "metadata.odb");

    [Fact]
    public void FromOdb_maps_a_table_and_its_fields_of_a_stand_in_file()
    {
        Database database = new ServerClass().Open(OdbFile, "ADMIN", "secret");
        Table ksTable = database.Tables["Address"];

        // FromOdb copies the id, names, tenancy option and the title, permission, filter and
        // read-user expressions; an expression the table lacks comes back null.
        TableDescriptor table = ksTable.FromOdb();
        Assert.Equal(new Guid("3F2504E0-4F89-41D3-9A0C-0305E82C3301"), table.ObjectId);
        Assert.Equal("Address", table.Name);
        Assert.Equal("ADDRESSES", table.SqlName);
        Assert.Equal(MultiTenancyOptions.Alltenants, table.MultiTenancyOptions);
        Assert.Equal("T(\"Address_Title\",1)", table.TitleExpression);
        Assert.Equal("Address.Locked", table.DeletePermissionExpression);
        Assert.Equal("Address.Active", table.FilterExpression);
        Assert.Null(table.ReadPermissionListExpression);
        Assert.Equal("Address.Owner", table.ReadUserListExpression);

        // Fields are mapped with the owning table's id passed in, which lands in TableObjectId.
        var name = (FieldDescriptor)ksTable.Fields["Name"].FromOdb(table.ObjectId);
        Assert.Equal(new Guid("7C9E6679-7425-40DE-944B-E07FC1F90AE7"), name.ObjectId);
        Assert.Equal(table.ObjectId, name.TableObjectId);
        Assert.Equal("Name", name.SqlName);   // no SQL name of its own
        Assert.Equal(PropertyType.String, name.ValueType);
        Assert.Equal(80, name.StringLength);
        Assert.True(name.IsNoInput);
        Assert.False(name.IsNoUpdate);
        Assert.Equal(0, name.Position);
        Assert.Equal("\"unknown\"", name.DefaultValueExpression);
        Assert.Equal("Address.Name", name.SaveCheckExpression);
        Assert.Null(name.SaveValueExpression);
        Assert.Equal(new Guid("0E984725-C51C-4BF4-9960-E1C80E27ABA0"), name.LookupObjectId);   // the lookup variable's id

        var zip = (FieldDescriptor)ksTable.Fields["Zip"].FromOdb(table.ObjectId);
        // Its id holds the unit 0xDD8D (a lone surrogate), which must come back unchanged.
        Assert.Equal(new Guid("A1B2C3D4-1111-4222-8DDD-944455556666"), zip.ObjectId);
        Assert.Equal("ZIPCODE", zip.SqlName);
        Assert.Equal(PropertyType.Long, zip.ValueType);
        Assert.NotEqual(10, zip.StringLength);   // only text fields take their length
        Assert.Equal(1, zip.Position);
        Assert.Null(zip.LookupObjectId);
        database.Close();
    }

    private static License NewLicense(string name, OrgDbLicenseType type, DateTime validUntil, string featureCodes = null, int users = 0, int concurrent = 0)
    {
        // Moq overrides License's members to return the given values; in the export, permanent
        // users become MaxUsers and concurrent users MaxUsersConcurrent.
        var license = new Mock<License>();
        license.Setup(l => l.Name).Returns(name);
        license.Setup(l => l.Type).Returns(type);
        license.Setup(l => l.ValidUntil).Returns(validUntil);
        license.Setup(l => l.FeatureCodes).Returns(featureCodes);
        license.Setup(l => l[OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT]).Returns(users);
        license.Setup(l => l[OrgDbUserActivityEnum.ORGDB_USERACTIVITY_CONCURRENT]).Returns(concurrent);
        return license.Object;
    }

    /// <summary>A database whose licences the test hands in (the OrgDb stand-in holds none).</summary>
    private static Database NewDatabase(string licenseString, params License[] licenses)
    {
        var collection = new Mock<Licenses>();
        collection.Setup(c => c.Count).Returns(licenses.Length);
        // Enumeration is set up on the non-generic IEnumerable interface, and the lambda gives
        // each call a fresh enumerator over the array.
        collection.As<IEnumerable>().Setup(c => c.GetEnumerator()).Returns(() => licenses.GetEnumerator());
        var database = new Mock<Database>();
        database.Setup(d => d.Licenses).Returns(collection.Object);
        database.Setup(d => d.License).Returns(licenseString);
        return database.Object;
    }

    private static async Task<int> ExportAsync(Database database)
    {
        LicensingModule.Saved.Clear();
        // The descriptors beside the tests (the exporter's file setting; a file overrides 115's catalogue).
        LicenseExporter.LicensesFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseDescriptors.xml");
        // ExecuteAsync returns how many records were saved.
        await using var exporter = new LicenseExporter("Data Source=target", Guid.Empty, database);
        return await exporter.ExecuteAsync();
    }

    /// <summary>
    /// The database licence gives product, version and customer; a server licence and a site licence
    /// with its feature codes become records of the licence store, each with the checksum that 102
    /// computes (no licence is made to pass a check).
    /// </summary>
    [Fact]
    public async Task LicenseExporter_parses_the_licence_string_and_maps_the_licence_types()
    {
        // The licence string is split at hyphens: the first part names the product, the second
        // gives the version and the last the serial number.
        int saved = await ExportAsync(NewDatabase("CRM-7.1-0-0-0-C0042",
            NewLicense("SRV", OrgDbLicenseType.orgDbLtServer, new DateTime(1899, 12, 30), users: 10, concurrent: 3),
            NewLicense("SITE", OrgDbLicenseType.orgDbLtSite, new DateTime(2030, 1, 1), "DMS*UNKNOWN")));

        Assert.Equal(3, saved);   // the unknown feature code is skipped
        Assert.Equal(new[] { "SRV", "SITE", "DMS" }, LicensingModule.Saved.Select(l => l.ShortName));
        Assert.Equal(new[] { LicenseType.License, LicenseType.SiteLicense, LicenseType.Feature }, LicensingModule.Saved.Select(l => l.LicenseType).ToArray());

        LicenseBase server = LicensingModule.Saved[0];
        Assert.Equal(new Guid("6F1A2B3C-4D5E-4F60-8172-93A4B5C6D7E8"), server.LicenseKey);
        Assert.Equal(new Guid("2C1E5B0A-7F3D-4E6A-9B21-5D4C3B2A1908"), server.MasterLicenseKey);   // the product's
        Assert.Equal("C0042", server.SerialNumber);
        Assert.Equal("7.1", server.Version);
        Assert.Equal(10, server.MaxUsers);
        Assert.Equal(3, server.MaxUsersConcurrent);
        // The server licence's old date turns into DateTime.MaxValue while the site licence keeps
        // its real expiry.
        Assert.Equal(DateTime.MaxValue, server.Expires);   // before 1900: no expiry
        Assert.Equal(new DateTime(2030, 1, 1), LicensingModule.Saved[1].Expires);
        // Each saved record carries the checksum that Encode computes from the record itself.
        Assert.All(LicensingModule.Saved, l => Assert.Equal(LicenseBase.Encode(l), l.Checksum));
    }

    [Fact]
    public async Task LicenseExporter_refuses_an_unknown_product_and_an_unknown_licence_type()
    {
        // Failures are wrapped in ExporterException: an unknown product in the licence string
        // surfaces a LicensingException inside, and an unrecognised licence type an
        // ArgumentException.
        var unknownProduct = await Assert.ThrowsAsync<ExporterException>(() => ExportAsync(NewDatabase("OTHER-7.1-0-0-0-C0042",
            NewLicense("SRV", OrgDbLicenseType.orgDbLtServer, DateTime.Today))));
        Assert.IsType<LicensingException>(unknownProduct.InnerException);

        var unknownType = await Assert.ThrowsAsync<ExporterException>(() => ExportAsync(NewDatabase("CRM-7.1-0-0-0-C0042",
            NewLicense("SRV", (OrgDbLicenseType)0x40, DateTime.Today))));
        Assert.IsType<ArgumentException>(unknownType.InnerException);
        // Saved stays empty, so neither failure stores a partial result before throwing.
        Assert.Empty(LicensingModule.Saved);
    }
}
