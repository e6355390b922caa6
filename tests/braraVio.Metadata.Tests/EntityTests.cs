using System;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Linq;
using braraVio.Data.Settings;
using braraVio.Metadata.Entity;
using Xunit;

namespace braraVio.Metadata.Tests
{
    /// <summary>A settings class of the program that stores it, as the callers of OrgSetting&lt;T&gt; have.</summary>
    public class GridLayout
    {
    }

    /// <summary>
    /// Lets EF build the metadata model without SQL Server (app.config names it): a fixed SQL Server
    /// manifest token, and no database check for the test context.
    /// </summary>
    public class OfflineDbConfiguration : DbConfiguration
    {
        private sealed class SqlServer2008 : IManifestTokenResolver
        {
            public string ResolveManifestToken(DbConnection connection) => "2008";
        }

        public OfflineDbConfiguration()
        {
            SetManifestTokenResolver(new SqlServer2008());
            SetDatabaseInitializer<OfflineDataContext>(null);
        }
    }

    /// <summary>
    /// The metadata DataContext with its model and entities. EF looks for sets on the context's own
    /// type, so this derived type keeps DataContext's explicit IOrgDataContext.Properties (a second
    /// set of DataProperty) out of the set discovery, which refuses to build the model otherwise.
    /// </summary>
    public class OfflineDataContext : DataContext
    {
        public OfflineDataContext() : base("Data Source=localhost;Initial Catalog=Crm") { }
    }

    public class EntityTests
    {
        [Fact]
        public void UserMark_SavedThenChangedAndSavedAgain_WritesOnlyTheNewChange()
        {
            // A stored mark of table Adressen with the records a and b marked.
            var table = new TableDescriptor(Guid.NewGuid(), "Adressen");
            var mark = new UserMark(Guid.NewGuid(), "Mailing") { Table = table };
            Guid a = Guid.NewGuid(), b = Guid.NewGuid(), c = Guid.NewGuid(), d = Guid.NewGuid();
            mark.Entries = new[] { new UserMarkEntry(mark.ObjectId, a), new UserMarkEntry(mark.ObjectId, b) };
            // UniqueId is the stored row's key, which EF fills in when it reads the mark.
            typeof(UserMark).GetProperty(nameof(UserMark.UniqueId)).SetValue(mark, 7);

            // Unmark a, mark c, save; SaveChanges writes the rows and accepts the changes.
            mark.RemoveEntry(a);
            mark.AddEntry(c);
            using (var context = new OfflineDataContext())
            {
                mark.Save(context);
                Assert.Equal(EntityState.Deleted, context.ChangeTracker.Entries<UserMarkEntry>().Single(e => e.Entity.ReferenceObjectId == a).State);
                Assert.Equal(EntityState.Added, context.ChangeTracker.Entries<UserMarkEntry>().Single(e => e.Entity.ReferenceObjectId == c).State);
                ((IObjectContextAdapter)context).ObjectContext.AcceptAllChanges();
            }

            // Then mark d and save again: only d is to be inserted; a is gone and c stored already.
            mark.AddEntry(d);
            using (var context = new OfflineDataContext())
            {
                mark.Save(context);
                var written = context.ChangeTracker.Entries<UserMarkEntry>()
                                     .Where(e => e.State != EntityState.Unchanged)
                                     .Select(e => e.Entity.ReferenceObjectId + " " + e.State);
                Assert.Equal(new[] { d + " Added" }, written);
            }
        }

        [Fact]
        public void OrgSetting_OfAProgramsOwnType_KeepsThatTypeAndItsSection()
        {
            var setting = new OrgSetting<GridLayout>("Columns", "Name;City");

            Assert.Equal(typeof(GridLayout), setting.ValueType);
            Assert.Equal(nameof(GridLayout), setting.NSpace);
            Assert.Equal("Name;City", setting.Value);
        }

        [Fact]
        public void OrgImage_Base64Data_FollowsANewImage()
        {
            var image = new OrgImage(Guid.NewGuid()) { ImageData = new byte[] { 1, 2, 3 } };
            Assert.Equal("AQID", image.Base64Data);

            image.ImageData = new byte[] { 4, 5, 6, 7 };

            Assert.Equal("BAUGBw==", image.Base64Data);
        }
    }
}
