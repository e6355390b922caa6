namespace braraVio.OrgDataFacade.Model.Validation
{
    using System;
    using System.Globalization;
    using System.Text.RegularExpressions;
    using Public.Model.Validation;

    /// <summary>
    /// The check of one value against this rule (IOrgDataValidator.Validate).
    /// </summary>
    public partial class OrgDataValidator
    {
        public bool Validate(object value)
        {
            var text = value is IFormattable formattable
                ? formattable.ToString(IsDateTime && value is DateTime ? Format : null, Culture ?? CultureInfo.CurrentCulture)
                : value?.ToString() ?? string.Empty;

            switch (ValidationType)
            {
                case ValidationType.MaximumLengthValidation:
                    return Length <= 0 || text.Length <= Length;
                case ValidationType.MinimumLengthValidation:
                    return text.Length >= Length;
                case ValidationType.PatternValidation:
                    // The limit of the relational expression (ModelValidatorFactory keeps "len(x)<n" as n + 1).
                    return Length <= 0 || text.Length < Length;
                case ValidationType.ExpressionPattern:
                    return string.IsNullOrEmpty(Expression) || text.Length == 0 || Regex.IsMatch(text, Expression);
                default:
                    // Read-only and visibility rules describe the field; they refuse no value.
                    return true;
            }
        }
    }
}
