/*
 * Tests each validator with values inside, on and outside its limits, then restores a validator
 * from JSON written with DataValidator.DefaultSerializerSettings, where the embedded $type selects
 * the class to create.
 */
using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Shared.Validation;
using Newtonsoft.Json;
using Xunit;

namespace braraVio.Data.Shared.Tests
{
    public class ValidatorTests
    {
        [Fact]
        public void RangeAndLengthValidators_AcceptInsideAndRefuseOutside()
        {
            var numeric = new NumericRangeValidator { MinValue = 1, MaxValue = 10 };
            // Both limits are inclusive: 1 and 10 pass, 11 fails.
            Assert.True(numeric.Validate(1));
            // Text is parsed as a number, and text that does not parse fails instead of throwing.
            Assert.True(numeric.Validate("10"));
            Assert.False(numeric.Validate(11));
            Assert.False(numeric.Validate("abc"));

            var length = new LengthValidator { MinLength = 2, MaxLength = 4 };
            Assert.True(length.Validate("abcd"));
            Assert.False(length.Validate("abcde"));
            Assert.False(length.Validate("a"));
            // The empty string passes despite MinLength 2, while "a" fails.
            Assert.True(length.Validate(""));

            var date = new DateTimeValidator { MinValue = new DateTime(2020, 1, 1), MaxValue = new DateTime(2020, 12, 31) };
            Assert.True(date.Validate(new DateTime(2020, 6, 1)));
            Assert.False(date.Validate(new DateTime(2021, 1, 1)));
            // A value that is not a DateTime throws InvalidCastException rather than returning
            // false.
            Assert.Throws<InvalidCastException>(() => date.Validate(new object()));
        }

        [Fact]
        public void NotNullPatternAndReferenceValidators_AcceptAndRefuse()
        {
            var notNull = new NotNullValidator();
            Assert.True(notNull.Validate("x"));
            // The empty string fails just as null does.
            Assert.False(notNull.Validate(""));
            Assert.False(notNull.Validate(null));
            // IsValid keeps the outcome of the last Validate call, here the failed null check.
            Assert.False(notNull.IsValid);

            var pattern = new PatternValidator { Pattern = "^[0-9]{5}$" };
            Assert.True(pattern.Validate("12345"));
            Assert.False(pattern.Validate("1234a"));

            // Validate(value, reference) compares value against reference with ComparisionType: 5
            // > 3 passes, 3 > 5 fails.
            var reference = new ReferenceValidator { ComparisionType = ComparisionType.Greater };
            Assert.True(reference.Validate(5, 3));
            Assert.False(reference.Validate(3, 5));
            // An int value against a long reference is expected to fail although 5 > 3.
            Assert.False(reference.Validate(5, 3L));
            // A null value passes against any reference.
            Assert.True(reference.Validate(null, 3));
        }

        [Fact]
        public void ReferenceValidator_ComparesTextsByValue()
        {
            var equal = new ReferenceValidator { ComparisionType = ComparisionType.Equal };
            Assert.True(equal.Validate("Berlin", "Berlin"));
            Assert.False(equal.Validate("Berlin", "Bonn"));
        }

        [Fact]
        public void CreateFromJson_RestoresTheValidatorOfTheStoredType()
        {
            var json = JsonConvert.SerializeObject(new PatternValidator { Pattern = "^a+$", ErrorMessage = "only a" }, DataValidator.DefaultSerializerSettings);

            var restored = Assert.IsType<PatternValidator>(DataValidator.CreateFromJson(json));
            Assert.Equal("only a", restored.ErrorMessage);
            Assert.True(restored.Validate("aaa"));
            Assert.False(restored.Validate("ab"));

            // JSON whose $type names a class that is not a validator yields null rather than an
            // exception.
            Assert.Null(DataValidator.CreateFromJson("{\"$type\":\"System.String, mscorlib\"}"));
        }
    }
}
