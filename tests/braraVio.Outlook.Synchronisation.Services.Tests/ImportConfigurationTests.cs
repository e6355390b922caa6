using System;
using System.IO;
using System.Linq;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Xunit;

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    [Collection(nameof(Engine))]
    public class ImportConfigurationTests
    {
        /// <summary>
        /// The table snapshot reads each table's ImportConfiguration property into its field
        /// mappings: which Outlook property goes into which field, per data type.
        /// </summary>
        [Fact]
        public void The_field_mapping_is_read_from_the_import_configuration()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();
            var tables = engine.Factory.Create<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>>();

            Assert.Equal(new[] { "Adressen", "Aktivitaeten" }, tables.ImportTables.Select(t => t.Name).OrderBy(n => n));
            var contact = tables.GetTable("Adressen").ImportConfig.ImportTypes.Single(t => t.DataType == "braraVio.Contact");
            Assert.Equal(new[] { ("FirstName", "Vorname"), ("LastName", "Name"), ("CompanyName", "Firma") },
                contact.FieldMappings.Select(m => (m.Query, m.Target)));
            Assert.All(contact.FieldMappings, m => Assert.Equal(QueryType.Default, m.QueryType));
            var message = tables.GetTable("Adressen").ImportConfig.ImportTypes.Single(t => t.DataType == "braraVio.Message");
            Assert.Equal(QueryType.Constant, message.FieldMappings.Single(m => m.Target == "Art").QueryType);
            var appointment = tables.GetTable("Aktivitaeten").ImportConfig.ImportTypes.Single();
            Assert.Equal("braraVio.Appointment", appointment.DataType);
            Assert.Equal("Datum", appointment.FieldMappings.Single(m => m.Query == "Start").Target);
        }

        /// <summary>
        /// A table without an ImportConfiguration property is no target: shown in the CRM client, the
        /// filing context finds no import table for it (the add-in then warns of the wrong table).
        /// </summary>
        [Fact]
        public void A_table_without_import_configuration_is_no_target()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();
            var tables = engine.Factory.Create<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>>();
            var context = engine.Factory.Create<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();

            Assert.True(tables.TryFindTable("Adressmerkmale", out var features));
            Assert.Null(features.ImportConfig);
            Assert.False(features.IsImportTable);
            engine.Client.ShowTable(engine.Client.Database.Tables["Adressmerkmale"]);
            Assert.Null(context.GetCurrentImportTable("braraVio.Message", null));

            engine.Client.ShowTable(engine.Client.Database.Tables["Adressen"]);
            Assert.Equal("Adressen", context.GetCurrentImportTable("braraVio.Message", null).Name);
            Assert.Null(context.GetCurrentImportTable("braraVio.Appointment", null));   // no such import type there
        }

        /// <summary>
        /// A database where the older add-on is still set up (its property GSOLS_Name) stops the
        /// synchronisation of contacts and appointments with the uninstall instructions; other
        /// items are still filed.
        /// </summary>
        [Fact]
        public void A_legacy_add_on_property_stops_contacts_and_appointments()
        {
            using var engine = new Engine("crm.xml");
            var properties = engine.Client.Database.Properties;
            Assert.True(properties.CheckGSOLS("braraVio.Contact"));

            properties.Create("GSOLS_Name", "braraVio Outlook Sync 1.0");
            var shown = new StringWriter();
            var error = Console.Error;
            Console.SetError(shown);   // the WPF stand-in's message box writes its text there
            try
            {
                Assert.False(properties.CheckGSOLS("braraVio.Contact"));
                Assert.False(properties.CheckGSOLS("braraVio.Appointment"));
                Assert.True(properties.CheckGSOLS("braraVio.Message"));
            }
            finally
            {
                Console.SetError(error);
            }
            Assert.Contains(ResourcesDecoder.UninstallInstructionsLegacyAddOn, shown.ToString());
        }
    }
}
