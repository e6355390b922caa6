/*
 * For each test, copies crm.odb from the output folder into a fresh temp folder, registers
 * OrgDataProvider and CityParser in an Autofac container, and resolves a provider on the copy.
 * Every test except the first opens with ADMIN and "secret" through TryOpen. The tests cover
 * paging by index, reading single entries, saving and deleting, persisted variables, documents,
 * reference and parser mappings, validators, and unknown tables. Dispose releases the provider,
 * then the container, then deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autofac;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Model;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using Xunit;

public sealed class OrgDataProviderTests : IDisposable
{
    /// <summary>
    /// The oid of an address record in the copied database, read by the entry tests.
    /// </summary>
    private const string Schulz = "5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1";
    /// <summary>
    /// The field names requested by the list calls.
    /// </summary>
    private static readonly string[] _listFields = { "Name", "Land", "Plz", "Ort" };

    private readonly string _dir = Path.Combine(Path.GetTempPath(), "orgdata-" + Guid.NewGuid().ToString("N"));
    private readonly IContainer _container;
    private readonly IOrgDataProvider _provider;

    public OrgDataProviderTests()
    {
        Directory.CreateDirectory(_dir);
        // Working on a copy means Save and Delete change only this test's file, never the file in
        // the output folder or another test's data.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), DbFile);
        var builder = new ContainerBuilder();
        // CityParser is registered because AddressWithCity's parser reference names it. The
        // provider receives this same container through its "container" parameter.
        builder.RegisterType<CityParser>();
        builder.RegisterType<OrgDataProvider>().As<IOrgDataProvider>();
        _container = builder.Build();
        _provider = NewProvider();
    }

    private string DbFile => Path.Combine(_dir, "crm.odb");

    /// <summary>
    /// NamedParameter names must match the provider's constructor parameter names. Each call
    /// resolves a separate provider on the same file, as the save test uses to read back through a
    /// second one.
    /// </summary>
    private IOrgDataProvider NewProvider() => _container.Resolve<IOrgDataProvider>(new NamedParameter("container", _container), new NamedParameter("odbPath", DbFile));

    public void Dispose()
    {
        _provider.Dispose();
        _container.Dispose();
        Directory.Delete(_dir, true);
    }

    [Fact]
    public void Open_RefusesWrongPasswordAndTheLicence()
    {
        // Open reports its failures as int codes. The wrong password gives the password error
        // while the licence feature is missing either way, so the password is checked before the
        // licence.
        Assert.Equal((int)OrgDataErrorCodes.ErrorWrongPassword, _provider.Open("ADMIN", "wrong", "OSWEBCL"));
        Assert.Equal((int)OrgDataErrorCodes.ErrorLicenseFeatureMissing, _provider.Open("ADMIN", "secret", "OSWEBCL"));
        // After both refused opens, no database is open, and reading a persisted variable throws
        // NoOpenDatabaseException.
        Assert.Throws<NoOpenDatabaseException>(() => _provider.PersistedVariable("Mandant"));
    }

    [Fact]
    public void Provider_PagesByIndexAndReadsAnEntry()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        // ChangeIndex sets the index to Name and returns a first page of 2 records. The five names
        // in order are Albers, Huber, Keller, Meier and Schulz, so position 1 with 2 records gives
        // the third and fourth, Keller and Meier.
        var first = _provider.ChangeIndex<IOrgDataShortAddress>("Name", null, 2, -1, _listFields);
        var second = _provider.GetListByPosition<IOrgDataShortAddress>(1, 2, null, _listFields);

        Assert.Equal(new[] { "Albers", "Huber" }, first.List.Select(a => ((OrgDataShortAddress)a).Name));
        Assert.Equal(new[] { "Keller", "Meier" }, second.List.Select(a => ((OrgDataShortAddress)a).Name));
        // CountRecords is the total of 5 records, not the size of the page, and Index still holds
        // the index that ChangeIndex set.
        Assert.Equal(5, second.CountRecords);
        Assert.Equal("Name", second.Index);

        var entry = _provider.GetSingleEntry<IOrgDataAddress>(Guid.Parse(Schulz), new[] { "Name", "Plz", "Ort" }) as OrgDataAddress;
        Assert.Equal(("Schulz", "10115", "Berlin", "ADMIN"), (entry.Name, entry.Plz, entry.Ort, entry.CreatedBy));
    }

    [Fact]
    public void Provider_SavesANewRecordAndDeletesIt()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));
        var address = (OrgDataAddress)_provider.GetNewRecord<IOrgDataAddress>(null);
        // The name is saved with leading and trailing spaces and read back by a second provider as
        // "Neumann", so the stored value is trimmed.
        address.Name = "  Neumann ";
        address.Ort = "Bremen";

        var result = _provider.Save<IOrgDataAddress>(address);

        Assert.True(result.Success);
        // Save fills in the Oid of the new record.
        Assert.NotEqual(Guid.Empty, address.Oid);
        using (var other = NewProvider())
        {
            Assert.True(other.TryOpen("ADMIN", "secret"));
            Assert.Equal("Neumann", ((OrgDataAddress)other.GetSingleEntry<IOrgDataAddress>(address.Oid, new[] { "Name" })).Name);
        }

        // The delete here takes the oid as a string. The later calls show that a deleted record
        // reads as null, that deleting it again by Guid throws BraraVioDataException, and that
        // saving it fails with ErrorObjectNotFound instead of inserting it again.
        _provider.Delete<IOrgDataAddress>(address.Oid.ToString());

        Assert.Null(_provider.GetSingleEntry<IOrgDataAddress>(address.Oid, new[] { "Name" }));
        Assert.Throws<BraraVioDataException>(() => _provider.Delete<IOrgDataAddress>(address.Oid));
        var saveDeleted = _provider.Save<IOrgDataAddress>(address);
        Assert.False(saveDeleted.Success);
        Assert.Equal((int)OrgDataErrorCodes.ErrorObjectNotFound, saveDeleted.Errors.Single().ComError);
    }

    [Fact]
    public void PersistedVariable_IsReadAndWrittenAsJsonAndBinary()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        var variable = _provider.PersistedVariable("Mandant");

        // Value is compared as an object, so it must be the int 42. The JSON round trip gives the
        // long 42L, while the binary round trip gives the int 42 again.
        Assert.Equal((42, OrgDataValueTypes.Long), (variable.Value, variable.Type));
        Assert.Equal(42L, OrgDataPersistedVariable.CreateFrom(variable.ToJson()).Value);
        Assert.Equal(42, OrgDataPersistedVariable.CreateFrom(variable.ToBinaryArray()).Value);
        // The list form returns the single value in a one-element array.
        Assert.Equal(new object[] { 42 }, _provider.PersistedVariableAsList("Mandant"));
    }

    [Fact]
    public void GetDocument_FindsADocumentWhoseIdHoldsASurrogateUnit()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        // The id's first 16-bit unit is 0xD800, which a text decoding would turn into 0xFFFD.
        var document = _provider.GetDocument<IOrgDataActivity>(Guid.Empty, Guid.Parse("0000d800-0000-0000-0000-00000000dc01"));

        // DocData holds the ASCII bytes of "Angebot".
        Assert.Equal("Angebot", System.Text.Encoding.ASCII.GetString(document.DocData));
    }

    [Fact]
    public void Entry_MapsAReferenceAndAParserReference()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        // LandFull is filled from the reference mapped on Land, and CityUpper from
        // CityParser.Upper applied to Ort, so "Berlin" becomes "BERLIN".
        var entry = _provider.GetSingleEntry<AddressWithCity>(Guid.Parse(Schulz), new[] { "Name", "Land", "LandFull", "CityUpper" });

        Assert.Equal(("DE", "Deutschland", "BERLIN"), (entry.Land, entry.LandFull, entry.CityUpper));
    }

    [Fact]
    public void Validator_FromFieldPropertiesRefusesATooLongValue()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        var validator = _provider.GetValidator<IOrgDataShortAddress>(new[] { "Name", "Vorname" }, CultureInfo.GetCultureInfo("de-DE"));

        var name = validator.MemberValidators.Single(m => m.Fieldname == "Name");
        var maxLength = name.Validators.Single(v => v.ValidationType == braraVio.OrgDataFacade.Public.Model.Validation.ValidationType.MaxLength);
        // The field properties of Name give a maximum length of 12. "Schulz" has 6 characters and
        // passes, while "Schulz-Lüdenscheid" has 18 and fails.
        Assert.Equal(("Name", 12), (name.Fieldname, maxLength.Length));
        Assert.True(maxLength.Validate("Schulz"));
        Assert.False(maxLength.Validate("Schulz-Lüdenscheid"));
    }

    [Fact]
    public void Validator_OfADateTakesAFullDateOfTheCulture()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        var validator = _provider.GetValidator<IOrgDataShortAddress>(new[] { "Geburtstag" }, CultureInfo.GetCultureInfo("en-US"));

        var maxLength = validator.MemberValidators.Single().Validators.Single(v => v.ValidationType == braraVio.OrgDataFacade.Public.Model.Validation.ValidationType.MaxLength);
        // For a date field in en-US, the maximum length admits "12/24/2024", a full date of 10
        // characters in that culture.
        Assert.True(maxLength.Validate("12/24/2024"));
    }

    [Fact]
    public void UnknownTable_IsRefused()
    {
        Assert.True(_provider.TryOpen("ADMIN", "secret"));

        // Contract maps to table Vertraege, which the copied database does not have, and the
        // exception names that table.
        var error = Assert.Throws<UnknownTableException>(() => _provider.GetList<Contract>(null, 10, null));
        Assert.Equal("Vertraege", error.Tablename);
    }

    /// <summary>
    /// AddressWithCity reads the Adressen table like the short address and adds one field computed
    /// by a parser.
    /// </summary>
    [OrgDataTable("Adressen")]
    public class AddressWithCity : OrgDataShortAddress
    {
        /// <summary>
        /// CityUpper is filled by applying CityParser.Upper to the value of the Ort field.
        /// </summary>
        [OrgDataParserReference(typeof(CityParser), nameof(CityParser.Upper), "Ort")]
        public string CityUpper { get; set; }

        /// <summary>
        /// The parser relations are read from AddressWithCity itself, because the attribute on
        /// CityUpper is declared only on this derived type.
        /// </summary>
        protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations => GetMappedParserRelations<AddressWithCity>();
    }

    public class CityParser
    {
        /// <summary>
        /// Upper-cases with the invariant culture, so "Berlin" gives "BERLIN".
        /// </summary>
        public string Upper(string key) => key.ToUpperInvariant();
    }

    /// <summary>
    /// The table name given here does not exist in the copied database, which is what
    /// UnknownTable_IsRefused relies on.
    /// </summary>
    [OrgDataTable("Vertraege")]
    public class Contract : OrgDataShortAddress
    {
    }
}
