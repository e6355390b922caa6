/*
 * Matches a value's string form against the inherited Pattern as a regular expression. The Regex
 * is created on first use and then cached.
 */
using System;
using System.Text.RegularExpressions;
using TB.ComponentModel;
using braraVio.Data.Contracts.Validation;

namespace braraVio.Data.Shared.Validation
{
	public class PatternValidator : DataValidator, IPatternValidator
    {
		/// <summary>
		/// Built from Pattern at first access through Expression and reused after that. Later
		/// changes to Pattern do not rebuild it.
		/// </summary>
		private Regex _expression;

        public override bool Validate(object value, object referenceValue = null)
        {
			// Null passes; an empty value is left to a NotNullValidator to reject.
			if (value == null) return true;
			// A conversion that yields null is matched as the empty string.
			string check = value.To<string>() ?? string.Empty;
            return Expression.IsMatch(check);
        }

        public override string ToString()
        {
            return "PatternValidator: " + Pattern;
        }

        public PatternValidator()
            : this(Guid.NewGuid())
        {
        }

        public PatternValidator(Guid objectId)
            : base(objectId)
        {
            ValidationType = ValidationType.Pattern;
        }

		private Regex Expression
		{
			get
			{
				return 
					_expression ?? (_expression = new Regex(Pattern, RegexOptions.Compiled | RegexOptions.Singleline));
			}
		}
    }
}
