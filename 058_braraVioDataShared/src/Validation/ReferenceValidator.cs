/*
 * Compares a value with a reference value using a chosen comparison. The comparison is stored as
 * an integer in the inherited MinNumeric, and the reference source's Guid is stored as text in the
 * inherited Pattern. Validate passes when either side is null and fails when the runtime types
 * differ. Otherwise it dispatches on type: strings, Guids and booleans support only Equal and
 * NotEqual. Int, double, float, decimal, DateTime and TimeSpan each go to a helper covering all
 * six ordering comparisons. Any other type passes unchecked.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using braraVio.Common.Extensions;
using braraVio.Common.Extensions.Data;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Validation;
using TB.ComponentModel;

namespace braraVio.Data.Shared.Validation
{
	public class ReferenceValidator : DataValidator, IReferenceValidator
    {
		[JsonProperty, JsonConverter(typeof(StringEnumConverter))]
		public ComparisionType ComparisionType
		{
			// A null MinNumeric reads as Undefined. Otherwise the stored number is cast back to
			// the enum.
			get { return MinNumeric == null ? ComparisionType.Undefined : (ComparisionType)MinNumeric.Value; }
			// Stores the enum's underlying integer, so the comparison shares the numeric slot used
			// by range validators.
			set { MinNumeric = (int)value; OnPropertyChanged(); }
		}

		[JsonProperty]
		public Guid? ReferenceSourceObjectId
		{
			// A null or empty Pattern means there is no reference source. Otherwise the text is
			// parsed with Guid.Parse, which throws FormatException if it is not a Guid.
			get { return string.IsNullOrEmpty(Pattern) ? new Guid?() : Guid.Parse(Pattern); }
			// Assigning null stores null in Pattern, and the getter reads that back as null.
			set { Pattern = value?.ToStringWithoutBraces(); OnPropertyChanged(); }
		}

        public override bool Validate(object value, object referenceValue = null)
        {
	        // A missing value or reference is treated as passing.
	        if (value == null || referenceValue == null) return true;
	        // Runtime types must match exactly, with no numeric widening. An int 5 against a long
	        // 5 fails here.
	        if (value.GetType() != referenceValue.GetType()) return false;
            if (value is string || value is Guid || value is bool)
	        {
		        switch (ComparisionType)
		        {
			        case ComparisionType.Equal:
				        // For strings, Guids and booleans these compare by value equality.
				        return value.Equals(referenceValue);
			        case ComparisionType.NotEqual:
				        return !value.Equals(referenceValue);
			        // For these types, Undefined and the ordering comparisons such as Greater all
			        // pass.
			        default:
				        return true;
		        }
	        }
	        if (value is int)
		        return ValidateInt(value, referenceValue);
	        if (value is double)
		        return ValidateDouble(value, referenceValue);
	        if (value is float)
		        return ValidateFloat(value, referenceValue);
	        if (value is decimal)
				return ValidateDecimal(value, referenceValue);
	        if (value is DateTime)
				return ValidateDateTime(value, referenceValue);
	        if (value is TimeSpan)
				return ValidateTimeSpan(value, referenceValue);
	        // Types not listed above, such as long or short, pass without comparison.
	        return true;
        }

        public ReferenceValidator()
            : this(Guid.NewGuid())
        {
        }

        public ReferenceValidator(Guid objectId)
            : base(objectId)
        {
            ValidationType = ValidationType.Reference;
        }

		#region Helper

		/// <summary>
		/// The unboxing casts succeed because Validate has already checked that both operands share
		/// the same runtime type.
		/// </summary>
		private bool ValidateInt(object value, object referenceValue)
		{
			int checkValue = (int) value;
			int reference = (int) referenceValue;
			switch (ComparisionType)
			{
				case ComparisionType.Equal:
					return checkValue == reference;
				case ComparisionType.NotEqual:
					return checkValue != reference;
				case ComparisionType.Greater:
					return checkValue > reference;
				case ComparisionType.GreaterEqual:
					return checkValue >= reference;
				case ComparisionType.Less:
					return checkValue < reference;
				case ComparisionType.LessEqual:
					return checkValue <= reference;
			}
			// Undefined or any unlisted comparison fails in the numeric and time helpers, unlike
			// the string, Guid and boolean branch, where it passes.
			return false;
		}

		private bool ValidateDecimal(object value, object referenceValue)
		{
			decimal checkValue = (decimal)value;
			decimal reference = (decimal)referenceValue;
			switch (ComparisionType)
			{
				case ComparisionType.Equal:
					return checkValue == reference;
				case ComparisionType.NotEqual:
					return checkValue != reference;
				case ComparisionType.Greater:
					return checkValue > reference;
				case ComparisionType.GreaterEqual:
					return checkValue >= reference;
				case ComparisionType.Less:
					return checkValue < reference;
				case ComparisionType.LessEqual:
					return checkValue <= reference;
			}
			return false;
		}

		private bool ValidateDouble(object value, object referenceValue)
		{
			double checkValue = (double)value;
			double reference = (double)referenceValue;
			switch (ComparisionType)
			{
				case ComparisionType.Equal:
					// double.Epsilon is the smallest positive double, so Equal is effectively
					// exact. For 0.1 + 0.2 against 0.3, the difference is about 5.5e-17, so they
					// count as not equal. NaN fails both Equal and NotEqual, because NaN compares
					// false with anything.
					return Math.Abs(checkValue - reference) < double.Epsilon;
				case ComparisionType.NotEqual:
					return Math.Abs(checkValue - reference) > double.Epsilon;
				case ComparisionType.Greater:
					return checkValue > reference;
				case ComparisionType.GreaterEqual:
					return checkValue >= reference;
				case ComparisionType.Less:
					return checkValue < reference;
				case ComparisionType.LessEqual:
					return checkValue <= reference;
			}
			return false;
		}

		private bool ValidateFloat(object value, object referenceValue)
		{
			float checkValue = (float)value;
			float reference = (float)referenceValue;
			switch (ComparisionType)
			{
				case ComparisionType.Equal:
					// float.Epsilon is likewise the smallest positive float, so these checks
					// behave as exact equality and inequality.
					return Math.Abs(checkValue - reference) < float.Epsilon;
				case ComparisionType.NotEqual:
					return Math.Abs(checkValue - reference) > float.Epsilon;
				case ComparisionType.Greater:
					return checkValue > reference;
				case ComparisionType.GreaterEqual:
					return checkValue >= reference;
				case ComparisionType.Less:
					return checkValue < reference;
				case ComparisionType.LessEqual:
					return checkValue <= reference;
			}
			return false;
		}

		private bool ValidateDateTime(object value, object referenceValue)
		{
			// DateTime operators compare ticks only, so two values with the same ticks but
			// different Kind count as equal.
			DateTime checkValue = (DateTime)value;
			DateTime reference = (DateTime)referenceValue;
			switch (ComparisionType)
			{
				case ComparisionType.Equal:
					return checkValue == reference;
				case ComparisionType.NotEqual:
					return checkValue != reference;
				case ComparisionType.Greater:
					return checkValue > reference;
				case ComparisionType.GreaterEqual:
					return checkValue >= reference;
				case ComparisionType.Less:
					return checkValue < reference;
				case ComparisionType.LessEqual:
					return checkValue <= reference;
			}
			return false;
		}

	    private bool ValidateTimeSpan(object value, object referenceValue)
	    {
	        // TimeSpan comparisons use the signed tick count, so a negative span is less than
	        // zero.
	        TimeSpan checkValue = (TimeSpan) value;
	        TimeSpan reference = (TimeSpan) referenceValue;
	        switch (ComparisionType)
	        {
	            case ComparisionType.Equal:
	                return checkValue == reference;
	            case ComparisionType.NotEqual:
	                return checkValue != reference;
	            case ComparisionType.Greater:
	                return checkValue > reference;
	            case ComparisionType.GreaterEqual:
	                return checkValue >= reference;
	            case ComparisionType.Less:
	                return checkValue < reference;
	            case ComparisionType.LessEqual:
	                return checkValue <= reference;
	        }
	        return false;
	    }

	    #endregion
	}
}
