/*
 * Validates dates against optional bounds. Both bounds are stored as tick counts in the inherited
 * MinNumeric and MaxNumeric, so they share the base class's change handling and cloning. Both
 * bounds are inclusive, and an unset bound is open.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;
using braraVio.Data.Contracts.Validation;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Json;
using TB.ComponentModel;

namespace braraVio.Data.Shared.Validation
{
    public class DateTimeValidator : DataValidator, IDateTimeValidator
    {
        #region Public properties


        [JsonProperty]
        public DateTime? MaxValue
        {
            // The ticks are rebuilt into a DateTime with Kind Unspecified, so a UTC bound reads
            // back without its kind.
            get => MaxNumeric.HasValue ? new DateTime(MaxNumeric.Value) : (DateTime?)null;
            set
            {
                MaxNumeric = value?.Ticks;
                // Raises a change for MaxValue itself, because the value is stored under
                // MaxNumeric.
                OnPropertyChanged();
            }
        }

        [JsonProperty]
        public DateTime? MinValue
        {
            get => MinNumeric.HasValue ? new DateTime(MinNumeric.Value) : (DateTime?)null;
            set
            {
                MinNumeric = value?.Ticks;
                OnPropertyChanged();
            }
        }
        #endregion


        #region Overrides of DataValidator

        // The validated value has to be convertible to a DateTime.
        public override bool Validate(object value, object referenceValue = null)
        {
            // Unlike FloatRangeValidator, a value that cannot convert throws instead of returning
            // false.
            if (!value.IsConvertibleTo<DateTime>()) throw new InvalidCastException("FAILED! A parameter of Type 'DateTime' was expected");

            var timeStamp = value.To<DateTime>();

            // A value equal to MinValue passes, and one tick earlier fails.
            if (MinValue.HasValue && timeStamp < MinValue.Value) return false;

            return !MaxValue.HasValue || timeStamp <= MaxValue.Value;
        }

        public override string ToString()
        {
            return $"DateTimeRangeValidator [min: {(MinValue.HasValue ? MinValue.Value.ToString(CultureInfo.InvariantCulture) : "-")}" + 
                                           $" | max:{(MaxValue.HasValue ? MaxValue.Value.ToString(CultureInfo.InvariantCulture) : "-")}]";
        }

        #endregion

        #region Construction

        public DateTimeValidator() : this(Guid.NewGuid())
        {
        }

        public DateTimeValidator(Guid objectId) : base(objectId)
        {
            // Clone overwrites this ValidationType with the source's value.
            ValidationType = ValidationType.DateTime;
        }
        
        #endregion

    }
}
