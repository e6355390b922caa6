/*
 * Checks that a DataProperty given a DateTime with milliseconds returns an equal DateTime from
 * Value, so the stored value loses no precision.
 */
using System;
using braraVio.Data.Common.Entity;
using Xunit;

namespace braraVio.Data.Tests
{
    public class PropertyTests
    {
        [Fact]
        public void DateTimeValue_ReadsBackAsWritten()
        {
            var written = new DateTime(2020, 1, 2, 3, 4, 5, 678, DateTimeKind.Local);
            var property = new DataProperty(Guid.NewGuid(), "Due") { Value = written };

            Assert.Equal(written, (DateTime)property.Value);
        }
    }
}
