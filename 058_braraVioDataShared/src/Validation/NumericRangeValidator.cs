/*
 * Checks that a value converted to long lies within optional inclusive bounds. MaxValue and
 * MinValue read and write the inherited MaxNumeric and MinNumeric directly, with no conversion or
 * clamping, and raise OnPropertyChanged on every set.
 */
using System;
using TB.ComponentModel;
using braraVio.Data.Contracts.Validation;
using Newtonsoft.Json;
using braraVio.Common.Extensions.Data;

namespace braraVio.Data.Shared.Validation
{
	public class NumericRangeValidator : DataValidator, INumericRangeValidator
    {
        [JsonProperty]
        public long? MaxValue
        {
	        get { return MaxNumeric; }
	        set { MaxNumeric = value; OnPropertyChanged(); }
        }

        [JsonProperty]
        public long? MinValue
        {
	        get { return MinNumeric; }
	        set { MinNumeric = value; OnPropertyChanged(); }
        }

        public override bool Validate(object value, object referenceValue = null)
        {
	        // A value that cannot convert to long fails outright rather than being skipped.
	        if (!value.IsConvertibleTo(typeof(long))) return false;
	        long checkValue = value.To<long>();
	        // Either bound may be null, leaving that side open. With MinValue 10 and MaxValue
	        // null, 10 and 1000 pass and 9 fails.
	        return (MinValue == null || MinValue <= checkValue) && (MaxValue == null || checkValue <= MaxValue);
        }

        public override string ToString()
        {
            return
                $"NumericRangeValidator [min: {(MinValue.HasValue ? MinValue.Value.ToString() : "-")} | max:{(MaxValue.HasValue ? MaxValue.Value.ToString() : "-")}]";
        }

        public NumericRangeValidator()
            : this(Guid.NewGuid())
        {
        }

        public NumericRangeValidator(Guid objectId)
            : base(objectId)
        {
            ValidationType = ValidationType.NumericRange;
        }
    }
}
