/*
 * Rejects null, and rejects empty text for values convertible to string. The outcome is stored in
 * the inherited IsValid before it is returned.
 */
using System;
using TB.ComponentModel;
using braraVio.Data.Contracts.Validation;
using braraVio.Common.Extensions.Data;

namespace braraVio.Data.Shared.Validation
{
    public class NotNullValidator : DataValidator, INotNullValidator
    {
        public override bool Validate(object value, object referenceValue = null)
        {
            // A string-convertible value must also have non-empty text, so "" fails even though it
            // is not null.
            if (value.IsConvertibleTo<string>())
                IsValid = value != null && value.To<string>().Length > 0;
            else
                IsValid = value != null;
            return IsValid.Value;
        }

        public NotNullValidator() : this(Guid.NewGuid())
        {
        }

        public NotNullValidator(Guid objectId) : base(objectId)
        {
            ValidationType = ValidationType.NotNull;
        }
    }
}
