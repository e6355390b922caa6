/*
 * Checks the contracts layer by asserting observable results: that every public static string on
 * the message resources has text, how EntityNotFoundException renders a missing key, and how
 * PropertyTypeToSystemTypeConverter maps PropertyType values and CLR types in both directions. It
 * also covers the values that have no CLR type and the CLR types that have no PropertyType.
 */
using System;
using System.Linq;
using System.Reflection;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using Xunit;

namespace braraVio.Data.Contracts.Tests
{
    public class ContractsTests
    {
        [Fact]
        public void EveryMessageKeyHasText()
        {
            // Only public static string properties are read, each with a null target because
            // static properties need no instance, and the names whose value is null or empty are
            // collected.
            var missing = typeof(braraVio.Data.Messages.Resources)
                .GetProperties(BindingFlags.Public | BindingFlags.Static)
                .Where(p => p.PropertyType == typeof(string))
                .Where(p => string.IsNullOrEmpty((string)p.GetValue(null)))
                .Select(p => p.Name)
                .ToList();

            // Asserting on the list of names rather than a count makes a failure report which keys
            // lack text.
            Assert.Empty(missing);
        }

        [Fact]
        public void EntityNotFoundWithoutKeyReadsItsOwnTexts()
        {
            var ex = new EntityNotFoundException(null);

            // A null key is expected to surface as the literal text "null", and the message to
            // begin with the fixed text.
            Assert.Equal("null", ex.Key);
            Assert.StartsWith("Entity not found", ex.Message);
        }

        [Fact]
        public void ConverterMapsByValueSoCallerNamesWork()
        {
            var converter = new PropertyTypeToSystemTypeConverter();

            // ConvertFrom gets a null context and culture, so the mapping must not depend on
            // either.
            Assert.Equal(typeof(int), converter.ConvertFrom(null, null, PropertyType.Integer));
            Assert.Equal(typeof(string), converter.ConvertFrom(null, null, PropertyType.Text));
            Assert.Equal(typeof(DateTime), PropertyTypeToSystemTypeConverter.ConvertToSystemType(PropertyType.DateTimeValue));
        }

        [Fact]
        public void ConverterRefusesTypeWithoutSystemType()
        {
            var converter = new PropertyTypeToSystemTypeConverter();

            // For a PropertyType with no CLR counterpart, both the instance and the static path
            // are expected to throw InvalidCastException rather than return null.
            Assert.Throws<InvalidCastException>(() => converter.ConvertFrom(null, null, PropertyType.TypeArray));
            Assert.Throws<InvalidCastException>(() => PropertyTypeToSystemTypeConverter.ConvertToSystemType(PropertyType.MultiText));
        }

        [Fact]
        public void DecimalMapsToDecimalAndBack()
        {
            var type = PropertyTypeToSystemTypeConverter.ConvertToSystemType(PropertyType.Decimal);

            // Round trip Decimal to typeof(decimal) and back, once through the static method and
            // once through ConvertTo with typeof(PropertyType) as destination.
            Assert.Equal(PropertyType.Decimal, PropertyTypeToSystemTypeConverter.ConvertToPropertyType(type));
            Assert.Equal(PropertyType.Decimal, new PropertyTypeToSystemTypeConverter().ConvertTo(null, null, type, typeof(PropertyType)));
        }

        [Fact]
        public void UnlistedSystemTypeBecomesNothing()
        {
            Assert.Equal(PropertyType.Long, PropertyTypeToSystemTypeConverter.ConvertToPropertyType(typeof(long)));
            // A CLR type with no entry, such as Guid, maps to PropertyType.Nothing instead of
            // throwing, unlike the other direction above.
            Assert.Equal(PropertyType.Nothing, PropertyTypeToSystemTypeConverter.ConvertToPropertyType(typeof(Guid)));
        }
    }
}
