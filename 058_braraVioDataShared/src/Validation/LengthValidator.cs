/*
 * Checks that a value's string form has a length within optional inclusive bounds. The bounds are
 * kept in the inherited MaxNumeric and MinNumeric properties and exposed as int through the
 * JSON-serialized MaxLength and MinLength.
 */
using System;
using TB.ComponentModel;
using braraVio.Data.Contracts.Validation;
using Newtonsoft.Json;
using braraVio.Common.Extensions.Data;

namespace braraVio.Data.Shared.Validation
{
	public class LengthValidator : DataValidator, ILengthValidator
    {
		[JsonProperty]
	    public int? MaxLength
        {
	        get { return MaxNumeric?.To<int>(); }
	        set
	        {
	            // MaxNumeric is a long?, so the int is widened here and converted back in the
	            // getter.
	            MaxNumeric = (long?) value;
                OnPropertyChanged(); 
	        }
	    }

        [JsonProperty]
        public int? MinLength
        {
            get { return MinNumeric?.To<int>(); }
            set
            {
                // Negative minimums are clamped: setting -4 stores 0. A null value compares false
                // and stays null.
                if (value < 0) value = 0;
                MinNumeric = value;
                OnPropertyChanged(); 
            }
        }

        public override bool Validate(object value, object referenceValue = null)
        {
            if (value == null) return true;
            if (!value.IsConvertibleTo<string>()) return false;
	        int length = value.To<string>().Length;
            // An empty string passes whatever MinLength is. With MinLength 3, "" is valid.
            if (length == 0) return true;
	        // Both bounds are inclusive and a null bound is open. With MinLength 3 and MaxLength
	        // 5, "abcd" (4) passes and "ab" (2) fails.
	        return (MinLength == null || MinLength <= length) && (MaxLength == null || length <= MaxLength);
        }

        public override string ToString()
        {
            return 
                $"LengthValidator [min: {(MinLength.HasValue ? MinLength.Value.ToString() : "-")} | max:{(MaxLength.HasValue ? MaxLength.Value.ToString() : "-")}]";
        }

        public LengthValidator()
            : this(Guid.NewGuid())
        {
        }

        public LengthValidator(Guid objectId)
            : base(objectId)
        {
            ValidationType = ValidationType.Length;
        }
    }
}
