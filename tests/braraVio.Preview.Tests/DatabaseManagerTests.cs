using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using braraVio.Interop.Data;
using braraVio.Preview.ViewModels;
using Xunit;

namespace braraVio.Preview.Tests
{
    /// <summary>
    /// 035's database manager below the WPF window, on the CRM client and OrgDb stand-ins and a
    /// stand-in database file (crm.odb). The linked-document data that the listing reads from SQL
    /// Server cannot be had here: the file's (localdb) data source fails at once.
    /// </summary>
    public class DatabaseManagerTests : IDisposable
    {
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
        private readonly ApplicationClass _application = new ApplicationClass();

        public DatabaseManagerTests()
        {
            File.Copy("crm.odb", _file);
            _application.OpenDatabase(_file, "ADMIN", "secret");
        }

        public void Dispose()
        {
            _application.Quit();
            File.Delete(_file);
        }

        /// <summary>
        /// The manager as the COM proxy creates it. Its constructor's last step creates the PDF tool
        /// by ProgId, which Mono cannot (no COM): the constructor runs on an uninitialized object
        /// and stops there, everything before it done.
        /// </summary>
        private DatabaseManager NewDatabaseManager()
        {
            var manager = (DatabaseManager)FormatterServices.GetUninitializedObject(typeof(DatabaseManager));
            var constructor = typeof(DatabaseManager).GetConstructor(new[] { typeof(Application) });
            var error = Assert.Throws<TargetInvocationException>(() => constructor.Invoke(manager, new object[] { _application }));
            Assert.Equal("Unmanaged activation is not supported", Assert.IsType<NotImplementedException>(error.InnerException).Message);
            return manager;
        }

        [Fact]
        public void FollowsTheClientsActiveTableAndCurrentRecord()
        {
            var manager = NewDatabaseManager();
            var layouts = new List<PreviewChangedEventArgs>();
            var records = new List<PreviewChangedEventArgs>();
            manager.ActiveTableLayoutChanged += (sender, e) => layouts.Add(e);
            manager.RecordChanged += (sender, e) => records.Add(e);

            // As the view model starts it (PreviewViewModel.OnStartUp); no table is shown yet.
            manager.WakeUp();
            Assert.IsType<EmptyFieldViewModel>(Assert.Single(Assert.Single(layouts).DocumentFields));

            _application.ShowTable(_application.Database.Tables["Address"]);
            Assert.Equal(new List<string> { "Letter", "Contract" }, manager.GetDocumentFieldsFromCurrentWrapper());
            // Which of them hold a document, stored or linked, the listing asks SQL Server.
            var error = Assert.IsType<ErrorViewModel>(Assert.Single(layouts[1].DocumentFields));
            Assert.IsType<PlatformNotSupportedException>(error.CurrentException);

            _application.ActiveTable.Skip();
            Assert.IsType<ErrorViewModel>(Assert.Single(Assert.Single(records).DocumentFields));

            // Asleep, the manager follows neither the client nor the table.
            manager.Sleep();
            _application.ActiveTable.Skip(-1);
            _application.ShowTable(_application.Database.Tables["Address"]);
            Assert.Equal(2, layouts.Count);
            Assert.Single(records);
        }

        [Fact]
        public void ATableWithoutDocuments_ListsThoseOfItsDetailTableShownInTheWorkspace()
        {
            var manager = NewDatabaseManager();
            var layouts = new List<PreviewChangedEventArgs>();
            manager.ActiveTableLayoutChanged += (sender, e) => layouts.Add(e);
            manager.WakeUp();
            _application.Workspaces.ActiveWorkspace = _application.Workspaces["Customers"];
            _application.TableLayouts.ActiveTableLayout = _application.TableLayouts["Company"];

            _application.ShowTable(_application.Database.Tables["Company"]);

            // The addresses' documents are listed; which of them hold one, the listing asks SQL Server.
            var entry = Assert.IsType<ErrorViewModel>(Assert.Single(layouts.Last().DocumentFields));
            Assert.Equal("Address", entry.TableDisplayName);
        }

        [Fact]
        public void TheActiveTableLeadsItsDetailTablesDocuments_UntilTheManagerSleeps()
        {
            var manager = NewDatabaseManager();
            var records = new List<PreviewChangedEventArgs>();
            manager.RecordChanged += (sender, e) => records.Add(e);
            manager.WakeUp();
            _application.Workspaces.ActiveWorkspace = _application.Workspaces["Customers"];
            _application.TableLayouts.ActiveTableLayout = _application.TableLayouts["Company"];
            _application.ShowTable(_application.Database.Tables["Company"]);

            // The addresses' documents are listed, and a move in the company table refreshes them.
            _application.ActiveTable.Skip();
            Assert.Single(records);

            // Asleep, the manager follows no table.
            manager.Sleep();
            _application.ActiveTable.Skip();
            Assert.Single(records);
        }

        [Fact]
        public void SavesAStoredDocumentOfTheCurrentRecord()
        {
            _application.ShowTable(_application.Database.Tables["Address"]);
            var field = _application.ActiveTable.Fields["Letter"];

            // As the listing builds the entry of a document stored in the record.
            var document = new InternalDocumentViewModel(field.Document, new[] { ".doc" }, false, new TableChangedWrapper(_application.ActiveTable));
            var path = document.SaveOnTempPath(document.FileExtension, null, null);

            Assert.Equal("Dear customer,\nyour order has shipped.\n", File.ReadAllText(path));
            Assert.Equal(".txt", Path.GetExtension(path));
            Assert.Equal("Letter", document.FieldName);
            Assert.Equal("02.05.2024 09:30", document.CreationTime);
            // Without the licence feature FT only PDF, EML and MSG are previewed; XML always goes to disk.
            Assert.False(document.PreviewAllowed);
            Assert.True(document.MustSavedOnDisk(".xml"));
        }

        [Fact]
        public void ADraggedOutDocumentIsNamedByTheTablesExpression_InTheTempFolder()
        {
            _application.ShowTable(_application.Database.Tables["Address"]);
            var table = _application.ActiveTable;
            table.Properties.Create("OrgDataLinkedDocDefaultFilePrq", "Address.Name");
            table.Fields["Name"].Value = "Smith/Jones";
            var document = new InternalDocumentViewModel(table.Fields["Letter"].Document, new[] { ".doc" }, false, new TableChangedWrapper(table));

            var path = document.SaveOnTempPathWithUsefullName(document.FileExtension);

            Assert.Equal(Path.Combine(Path.GetTempPath(), "braraVioDocumentPreviewTemp", "Smith_Jones.txt"), path);
            Assert.Equal("Dear customer,\nyour order has shipped.\n", File.ReadAllText(path));
        }

        [Fact]
        public void TheSelectedEntryGoesToThePreviewControlByNameAndBytes()
        {
            _application.ShowTable(_application.Database.Tables["Address"]);
            var relay = new TableChangedWrapper(_application.ActiveTable);
            // Behind the licence check: the manager passes FT's answer as canPreviewAll.
            var document = new InternalDocumentViewModel(_application.ActiveTable.Fields["Letter"].Document, new[] { ".doc" }, true, relay);
            var viewModel = new PreviewViewModel();
            var changed = new List<string>();
            viewModel.PropertyChanged += (sender, e) => changed.Add(e.PropertyName);

            viewModel.SelectedDocument = document;

            Assert.Contains("PreviewDocument", changed);
            Assert.Equal("Letter.txt", viewModel.PreviewDocument.Name);
            Assert.Equal("Dear customer,\nyour order has shipped.\n", System.Text.Encoding.UTF8.GetString(viewModel.PreviewDocument.Bytes));
            // A type on the bad list is saved to disk and previewed by its path.
            viewModel.SelectedDocument = new InternalDocumentViewModel(_application.ActiveTable.Fields["Letter"].Document, new[] { ".txt" }, true, relay);
            Assert.Equal("Dear customer,\nyour order has shipped.\n", File.ReadAllText(viewModel.PreviewDocument.Name));
            Assert.Null(viewModel.PreviewDocument.Bytes);
        }

        /// <summary>The extensions saved to disk for the preview: the user's property, else the database's, else the setting.</summary>
        [Theory]
        [InlineData(".msg", ".msg")]
        [InlineData(null, ".doc;.docx;.xls")]
        public void TheBadExtensionListComesFromTheProperties(string userTypes, string expected)
        {
            if (userTypes != null)
                _application.Database.Users.CurrentUser.PrivateProperties.Create("OSDPR_DiskPreviewTypes", userTypes);

            var badFiles = (IEnumerable<string>)typeof(DatabaseManager).GetField("_badFiles", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(NewDatabaseManager());

            Assert.Equal(expected, string.Join(";", badFiles));
        }

        [Fact]
        public void WithoutTheProperties_TheBadExtensionListIsTheSetting()
        {
            _application.Database.Properties["OSDPR_DiskPreviewTypes"].Drop();

            var badFiles = (IEnumerable<string>)typeof(DatabaseManager).GetField("_badFiles", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(NewDatabaseManager());

            Assert.Equal(".pdf;.doc;.docx;.xls;.xlsx;.bmp;.jpg;.xml", string.Join(";", badFiles));
        }
    }
}
