/*
 * Tests DecimalJsonConverter, which writes decimals as strings with an m suffix and reads them
 * back. A string that merely looks like one, read into a string property, stays a string.
 */
using braraVio.Data.Common.ComponentModel;
using Newtonsoft.Json;
using Xunit;

namespace braraVio.Data.Tests
{
    public class ConverterTests
    {
        public class Priced
        {
            public string Name { get; set; }

            public decimal Price { get; set; }
        }

        public class Amount
        {
            public decimal Value { get; set; }
        }

        public class Label
        {
            public string Size { get; set; }

            public string Note { get; set; }
        }

        [Fact]
        public void DecimalJsonConverter_WritesTheStringsBesideTheDecimals()
        {
            var json = JsonConvert.SerializeObject(new Priced { Name = "Tee", Price = 42m }, new DecimalJsonConverter());

            // 42m becomes the string "42m", while Name stays a plain string.
            Assert.Equal("{\"Name\":\"Tee\",\"Price\":\"42m\"}", json);
        }

        [Fact]
        public void DecimalJsonConverter_ReadsBackADecimalWithSignAndFraction()
        {
            var json = JsonConvert.SerializeObject(new Amount { Value = -1.5m }, new DecimalJsonConverter());

            // Sign and fraction survive the round trip through "-1.5m".
            Assert.Equal(-1.5m, JsonConvert.DeserializeObject<Amount>(json, new DecimalJsonConverter()).Value);
        }

        [Fact]
        public void DecimalJsonConverter_ReadsBackStringsAsStrings()
        {
            var json = JsonConvert.SerializeObject(new Label { Size = "5m" }, new DecimalJsonConverter());

            var label = JsonConvert.DeserializeObject<Label>(json, new DecimalJsonConverter());

            // "5m" lands in a string property and stays text, and the unset Note reads back as
            // null.
            Assert.Equal(("5m", null), (label.Size, label.Note));
        }
    }
}
