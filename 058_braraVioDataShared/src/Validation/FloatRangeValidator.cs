/*
 * Checks that a value convertible to double lies within optional inclusive bounds, stored in the
 * inherited MinFloat and MaxFloat; an unset bound is open.
 */
using System;
using System.Globalization;
using braraVio.Data.Contracts.Validation;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Json;
using Newtonsoft.Json;
using TB.ComponentModel;

namespace braraVio.Data.Shared.Validation
{
    public class FloatRangeValidator : DataValidator, IFloatRangeValidator
    {
        #region Public properties

        /// <summary>
        /// Obere Grenze
        /// </summary>
        [JsonProperty]
        public double? MaxValue 
        {
            get => MaxFloat;
            set
            {
                MaxFloat = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Untere Grenze
        /// </summary>
        [JsonProperty]
        public double? MinValue
        {
            get => MinFloat;
            set
            {
                MinFloat = value;
                OnPropertyChanged();
            }
        }

        #endregion

        #region Overrides of DataValidator


        public override bool Validate(object value, object referenceValue = null)
        {
            // A value that cannot convert returns false rather than throwing.
            if (!value.IsConvertibleTo<double>()) return false;

            var numericValue = value.To<double>();
            // With Min 1.5 and Max 3, both 1.5 and 3 pass and 3.01 fails. With any bound set, NaN
            // fails, because every comparison with it is false.
            return (!MinValue.HasValue || (MinValue.Value <= numericValue)) && (!MaxValue.HasValue || (MaxValue.Value >= numericValue));
        }

        public override string ToString()
        {
            // Invariant culture keeps the decimal point, e.g. "FloatRangeValidator [min: 1.5 |
            // max:-]" when no maximum is set.
            return $"FloatRangeValidator [min: {(MinValue.HasValue ? MinValue.Value.ToString(CultureInfo.InvariantCulture) : "-")}" +
                   $" | max:{(MaxValue.HasValue ? MaxValue.Value.ToString(CultureInfo.InvariantCulture) : "-")}]";
        }

        #endregion

        #region Construction

        public FloatRangeValidator() : this(Guid.NewGuid())
        {
        }

        public FloatRangeValidator(Guid objectId) : base(objectId)
        {
            ValidationType = ValidationType.Float;
        }
        #endregion
    }
}
