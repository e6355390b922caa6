/*
 * Checks that adding a property twice under names that differ only in case leaves one property
 * holding the second value.
 */
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using Xunit;

namespace braraVio.Data.Shared.Tests
{
    public class PropertiesTests
    {
        /// <summary>An entity whose group loader starts an empty group, as the metadata and security entities do.</summary>
        private sealed class Entity : BaseWithProperties
        {
            public override string GroupName => "Entity";

            /// <summary>
            /// The group starts empty, so every property instance the test sees was created by
            /// AddProperty.
            /// </summary>
            protected override IPropertyGroup LoadPropertyGroup() => new PropertyGroup(ObjectId, GroupName, false);
        }

        [Fact]
        public void AddProperty_ByNameAgain_TakesTheNewValue()
        {
            var entity = new Entity();
            entity.AddProperty("Farbe", "rot");
            // The expected single property shows that names compare without regard to case and
            // that the later value replaces the earlier.
            entity.AddProperty("farbe", "blau");

            var property = Assert.Single(entity.PropertyGroupInstance.PropertyInstances);
            Assert.Equal("blau", property.Value);
        }
    }
}
