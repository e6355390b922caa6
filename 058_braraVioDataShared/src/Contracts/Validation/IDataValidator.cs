/*
 * Contracts for stored field validators. IDataValidator carries the settings of every kind
 * together, and its ValidationType selects the kind. The derived interfaces, one per
 * ValidationType value, add the typed bounds or reference settings of their kind;
 * INotNullValidator and IPatternValidator add nothing.
 */
using System;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Contracts.Validation
{
    /// <summary>
    /// Where a value is validated.
    /// </summary>
    public enum ValidationMode
    {
        LocalValidation,
        RemoteValidation
    }

    /// <summary>
    /// The kind of a validator (stored as its discriminator).
    /// </summary>
    public enum ValidationType
    {
        NotNull,
        Length,
        Pattern,
        NumericRange,
        Float,
        DateTime,
        Reference
    }

    /// <summary>
    /// A validator of field values, stored with its settings.
    /// </summary>
    public interface IDataValidator : IDataEntityBase
    {
        string Discriminator { get; }

        string ErrorMessage { get; set; }

        bool IsReadonly { get; set; }

        bool? IsValid { get; }

        double? MaxFloat { get; set; }

        double? MinFloat { get; set; }

        long? MaxNumeric { get; set; }

        long? MinNumeric { get; set; }

        string Pattern { get; set; }

        Guid ReferenceObjectId { get; set; }

        ValidationMode ValidationMode { get; set; }

        ValidationType ValidationType { get; set; }

        object Value { get; set; }

        /// <summary>
        /// referenceValue is optional and defaults to null, so a call without a value to compare
        /// against needs only the value.
        /// </summary>
        bool Validate(object value, object referenceValue = null);
    }

    public interface IDateTimeValidator : IDataValidator
    {
        DateTime? MaxValue { get; set; }

        DateTime? MinValue { get; set; }
    }

    /// <summary>
    /// The double bounds here and the long bounds of INumericRangeValidator match the types of the
    /// base's MinFloat/MaxFloat and MinNumeric/MaxNumeric pairs.
    /// </summary>
    public interface IFloatRangeValidator : IDataValidator
    {
        double? MaxValue { get; set; }

        double? MinValue { get; set; }
    }

    public interface ILengthValidator : IDataValidator
    {
        int? MaxLength { get; set; }

        int? MinLength { get; set; }
    }

    public interface INotNullValidator : IDataValidator
    {
    }

    public interface INumericRangeValidator : IDataValidator
    {
        long? MaxValue { get; set; }

        long? MinValue { get; set; }
    }

    public interface IPatternValidator : IDataValidator
    {
    }

    public interface IReferenceValidator : IDataValidator
    {
        ComponentModel.ComparisionType ComparisionType { get; set; }

        Guid? ReferenceSourceObjectId { get; set; }
    }
}
