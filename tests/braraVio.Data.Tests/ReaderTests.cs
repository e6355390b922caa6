/*
 * Exercises the data-reader extensions against an in-memory DataTable. FromReader builds one Row
 * per record, using the given Autofac scope in which Row is registered, and fills properties by
 * column name. SetValuesOnAsync fills a single object from the next record and throws once the
 * reader has no record left.
 */
using System;
using System.Threading.Tasks;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using Autofac;
using braraVio.Data.Extensions;
using Xunit;

namespace braraVio.Data.Tests
{
    public class ReaderTests
    {
        public class Row
        {
            public string Name { get; set; } = "unset";

            public string Comment { get; set; } = "kept";

            [NotMapped]
            public int Options => OptionsValue;

            /// <summary>
            /// The Options column reaches this internal property through its Column attribute,
            /// while the read-only Options marked NotMapped only exposes it; the test expects 3 and
            /// 5 to arrive this way.
            /// </summary>
            [Column("Options")]
            internal int OptionsValue { get; set; }

            /// <summary>
            /// Starts true so the test can show that FromReader leaves a filled row with IsModified
            /// false.
            /// </summary>
            public bool IsModified { get; set; } = true;
        }

        [Fact]
        public void FromReader_FillsOneObjectPerRowByColumnName()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("Comment", typeof(string));
            table.Columns.Add("Options", typeof(int));
            // This column has no matching property and must be ignored rather than fail the read.
            table.Columns.Add("Unknown", typeof(string));
            // The DBNull in Comment must leave the initializer value "kept" in place instead of
            // writing null.
            table.Rows.Add("first", DBNull.Value, 3, "x");
            table.Rows.Add("second", "text", 5, "y");

            var builder = new ContainerBuilder();
            builder.RegisterType<Row>();
            using (var scope = builder.Build())
            using (var reader = table.CreateDataReader())
            {
                var rows = reader.FromReader<Row>(scope);

                Assert.Equal(2, rows.Count);
                Assert.Equal("first", rows[0].Name);
                Assert.Equal("kept", rows[0].Comment);
                Assert.Equal(3, rows[0].Options);
                Assert.Equal("text", rows[1].Comment);
                Assert.Equal(5, rows[1].Options);
                Assert.False(rows[1].IsModified);
            }
        }

        [Fact]
        public async Task SetValuesOnAsync_ReportsTheEndOfTheReader()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add("first");

            using (var reader = table.CreateDataReader())
            {
                Assert.Equal("first", (await reader.SetValuesOnAsync(new Row())).Name);
                // The only row was consumed by the first call, so the second finds no record and
                // must throw InvalidOperationException.
                await Assert.ThrowsAsync<InvalidOperationException>(() => reader.SetValuesOnAsync(new Row()));
            }
        }
    }
}
