/*
 * Tests reading and writing .odbx files, which hold a connection string for the security, metadata
 * and licensing contexts plus a signature element. WriteOdbx builds such a file in a per-test temp
 * folder, with the licensing element optional and the metadata value either a name from
 * connectionStrings or any other text. ContextFactoryBase resolves one context's connection string
 * from the parsed XML and fails with ConfigurationErrorsException when the element or named entry
 * is missing. OdbxFile reads, saves and validates the file as a whole, refusing contents changed
 * after saving.
 */
using System;
using System.Configuration;
using System.IO;
using System.Threading.Tasks;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Data.Shared.IO;
using Xunit;

namespace braraVio.Data.Shared.Tests
{
    public sealed class OdbxTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance per test, so each test gets its own folder and its own
        /// test.odbx.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "odbx-" + Guid.NewGuid().ToString("N"));

        public OdbxTests() => Directory.CreateDirectory(_folder);

        public void Dispose() => Directory.Delete(_folder, true);

        /// <summary>
        /// The default metadata value "crm" is a name in connectionStrings rather than a connection
        /// string, so the resolving path is exercised; the signature attribute starts empty.
        /// </summary>
        private string WriteOdbx(bool withLicensing = true, string metadataValue = "crm")
        {
            var path = Path.Combine(_folder, "test.odbx");
            File.WriteAllText(path,
                "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
                "<braraVio><data>" +
                "<connectionStrings><add name=\"crm\" connectionString=\"Data Source=localhost;Initial Catalog=Crm\" /></connectionStrings>" +
                "<securityContext provider=\"System.Data.SqlClient\" connectionString=\"Data Source=localhost;Initial Catalog=Security\" authConnectionString=\"Data Source=localhost;Initial Catalog=Auth\" />" +
                $"<metadataContext provider=\"System.Data.SqlClient\" connectionString=\"{metadataValue}\" />" +
                (withLicensing ? "<licensingContext provider=\"System.Data.SqlClient\" connectionString=\"Data Source=localhost;Initial Catalog=Licensing\" />" : "") +
                "</data><signature signature=\"\" /></braraVio>");
            return path;
        }

        [Fact]
        public void ReadsEachContextsConnectionString_ResolvingANamedEntry()
        {
            // Root is the braraVio element that GetConnectionStringFromConfiguration searches with
            // each context's full tag.
            var configuration = ContextFactoryBase.GetConfigurationFromFile(WriteOdbx()).Root;

            Assert.Equal("Data Source=localhost;Initial Catalog=Security",
                ContextFactoryBase.GetConnectionStringFromConfiguration(configuration, OdbxFile.SecurityContextFullTag));
            // The metadata value "crm" resolves to the connectionString of the add element named
            // crm.
            Assert.Equal("Data Source=localhost;Initial Catalog=Crm",
                ContextFactoryBase.GetConnectionStringFromConfiguration(configuration, OdbxFile.MetadataContextFullTag));
            Assert.Equal("Data Source=localhost;Initial Catalog=Licensing",
                ContextFactoryBase.GetConnectionStringFromConfiguration(configuration, OdbxFile.LicensingContextFullTag));
        }

        [Fact]
        public void MissingContextOrEntry_FailsWithTheConfigurationErrors()
        {
            var withoutLicensing = ContextFactoryBase.GetConfigurationFromFile(WriteOdbx(withLicensing: false)).Root;
            // Without the licensing element the lookup fails, and the BareMessage is expected to
            // be the Fatal_FailedInitializingSecurity text.
            var missing = Assert.Throws<ConfigurationErrorsException>(() =>
                ContextFactoryBase.GetConnectionStringFromConfiguration(withoutLicensing, OdbxFile.LicensingContextFullTag));
            Assert.Equal(Resources.Fatal_FailedInitializingSecurity, missing.BareMessage);

            var unknownName = ContextFactoryBase.GetConfigurationFromFile(WriteOdbx(metadataValue: "nowhere")).Root;
            // A name with no matching add element fails with a different text,
            // Fatal_ConfigConnectionStringMissing.
            var noEntry = Assert.Throws<ConfigurationErrorsException>(() =>
                ContextFactoryBase.GetConnectionStringFromConfiguration(unknownName, OdbxFile.MetadataContextFullTag));
            Assert.Equal(Resources.Fatal_ConfigConnectionStringMissing, noEntry.BareMessage);

            // A missing file is not turned into a configuration error; FileNotFoundException
            // passes through.
            Assert.Throws<FileNotFoundException>(() => ContextFactoryBase.GetConfigurationFromFile(Path.Combine(_folder, "none.odbx")));
        }

        [Fact]
        public async Task SavesTheConfigurationBack()
        {
            var path = WriteOdbx();
            var odbx = await new OdbxFile(path).ReadOdbxAsync();
            // Unlike the resolving path above, ReadOdbxAsync keeps the metadata value as written,
            // the name "crm".
            Assert.Equal("crm", odbx.MetadataConnectionString);
            Assert.Equal("Data Source=localhost;Initial Catalog=Auth", odbx.AuthenticationConnectionString);

            odbx.MetadataConnectionString = "Data Source=server2;Initial Catalog=Crm2";
            odbx.LicensingContextDataProvider = "System.Data.SqlClient";
            // Writes the changed metadata and licensing values back to the same path.
            await odbx.SaveAsync();

            var reread = await new OdbxFile(path).ReadOdbxAsync();
            Assert.Equal("Data Source=server2;Initial Catalog=Crm2", reread.MetadataConnectionString);
            Assert.Equal("Data Source=localhost;Initial Catalog=Security", reread.SecurityConnectionString);
            // After saving the file passes validation, and the untouched security value survived
            // the round trip.
            Assert.True(await reread.ValidateAsync());

            // Changing any text after saving, here the server name, makes the instance
            // ValidateAsync return false.
            File.WriteAllText(path, File.ReadAllText(path).Replace("server2", "server3"));
            Assert.False(await new OdbxFile(path).ValidateAsync());
        }

        [Fact]
        public async Task ValidatingByPath_RefusesAFileChangedAfterSaving()
        {
            var path = WriteOdbx();
            var odbx = await new OdbxFile(path).ReadOdbxAsync();
            await odbx.SaveAsync();
            // The path overload of ValidateAsync returns the read configuration when the file is
            // valid and throws InvalidDataException otherwise, unlike the bool-returning instance
            // overload.
            Assert.Equal("crm", (await new OdbxFile().ValidateAsync(path)).MetadataConnectionString);

            File.WriteAllText(path, File.ReadAllText(path).Replace("Catalog=Security", "Catalog=Other"));
            await Assert.ThrowsAsync<InvalidDataException>(() => new OdbxFile().ValidateAsync(path));
        }
    }
}
