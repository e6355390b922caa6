/*
 * A WPF validation rule that rejects values that are not strings and strings shorter than three
 * characters, so "ab" fails and "abc" passes.
 */
using System.Globalization;
using System.Windows.Controls;
using braraVio.Shared.Windows.Properties;

namespace braraVio.Shared.Windows.ComponentModel
{
	public class FieldNotEmptyValidationRule : ValidationRule
	{
		#region ValidationRule member

		public override ValidationResult Validate(object value, CultureInfo cultureInfo)
		{
			if (!(value is string stringValue)) return new ValidationResult(false, Resources.Text_ValueIsNotValid);
			// The minimum length 3 is passed as the format argument of the localized message.
			if (stringValue.Length < 3) return new ValidationResult(false, string.Format(Resources.Text_AtLeastNumChars1, 3));
			return new ValidationResult(true, string.Empty);
		}

		#endregion ValidationRule member
	}
}
