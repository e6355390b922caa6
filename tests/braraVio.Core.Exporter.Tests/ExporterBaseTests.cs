/*
 * Tests two helpers of ExporterBase: reading an identifier out of a legacy expression, and copying
 * database properties onto an entity's property collection. The collection is a mock backed by a
 * plain list, which records every change.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;
using Moq;
using Xunit;

namespace braraVio.Core.Exporter.Tests;

public class ExporterBaseTests
{
    /// <summary>The smallest exporter: reaches the base's property copying as the exporters do.</summary>
    private sealed class PropertyExporter : ExporterBase
    {
        /// <summary>
        /// A subclass is needed because ParseProperties is protected.
        /// </summary>
        public PropertyExporter() : base("Server=none") { }

        public static int Copy(IEntityWithProperties entity, IEnumerable<Property> properties) => ParseProperties(entity, properties);
    }

    [Theory]
    [InlineData("X(\"ab_c\", 1)", "ab_c")]
    [InlineData("\"plain\"", "plain")]
    public void ParseLegacyIdentifier_takes_the_first_argument_of_a_literal_expression(string expression, string identifier)
    {
        Assert.Equal(identifier, ExporterBase.ParseLegacyIdentifier(expression));
    }

    [Fact]
    public void ParseProperties_adds_replaces_and_deletes_the_leftovers()
    {
        var database = new ServerClass().Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "properties.odb"), "ADMIN", "secret");
        var stored = new List<IDataProperty> { new DataProperty(Guid.Empty, "COLOR", "red"), new DataProperty(Guid.Empty, "Obsolete", "x") };
        var properties = new Mock<IDataProperties>();
        // GetEnumerator returns an enumerator over a fresh copy, so the mock's Remove can change
        // the list while a caller is still iterating.
        properties.Setup(p => p.GetEnumerator()).Returns(() => stored.ToList().GetEnumerator());
        // Add updates an entry whose name matches ignoring case, else appends one, and returns it.
        properties.Setup(p => p.Add(It.IsAny<string>(), It.IsAny<object>(), false))
                  .Returns((string name, object value, bool _) =>
                  {
                      var property = stored.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                      if (property == null) stored.Add(property = new DataProperty(Guid.Empty, name, value));
                      else property.Value = value;
                      return property;
                  });
        properties.Setup(p => p.Remove(It.IsAny<IDataProperty>())).Returns((IDataProperty p) => stored.Remove(p));
        var entity = new Mock<IEntityWithProperties>();
        entity.Setup(e => e.Properties).Returns(properties.Object);

        var count = PropertyExporter.Copy(entity.Object, database.Properties.Cast<Property>());

        // COLOR with green replaces the stored red, Size is added, and Obsolete, which the file
        // lacks, is removed; the count covers the two copied properties.
        Assert.Equal(2, count);
        Assert.Equal(new[] { "COLOR=green", "Size=3" }, stored.Select(p => p.Name + "=" + p.Value).OrderBy(s => s));
    }
}
