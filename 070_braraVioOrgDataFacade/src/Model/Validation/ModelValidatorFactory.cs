/*
 * Builds configured OrgDataValidator instances for a model field and a validation type. Settings
 * come from the field's MOBVAL_ properties, with the culture's date and time formats as the
 * fallback. Create resolves a validator from the Autofac scope and sets the members every
 * validator shares. It then fills Length, Expression, Format or BoolValue for the requested type,
 * and returns null when the field offers nothing to check. The public Evaluate* helpers expand
 * {ShortDate}, {Time} and {ShortTime} in property values into culture formats, lengths or regex
 * fragments. Beyond the logger, the only shared state is two static read-only tables.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Model.Validation;
using log4net;

namespace braraVio.OrgDataFacade.Model.Validation
{
	public static class ModelValidatorFactory
	{
		#region Constants (and readonly fields)

		/// <summary>
		/// Property keys read from field.Properties: the MOBVAL_Evaluate* values may contain {…}
		/// symbols that are expanded per culture, while MOBVAL_Format and MOBVAL_Pattern are
		/// returned unchanged.
		/// </summary>
		private const string _mobValEvalFormat = "MOBVAL_EvaluateFormat";
		private const string _mobValEvalLength = "MOBVAL_EvaluateLength";
		private const string _mobValEvalPattern = "MOBVAL_EvaluatePattern";
		private const string _mobValFormat = "MOBVAL_Format";
		private const string _mobValLength = "MOBVAL_Length";
		private const string _mobValPattern = "MOBVAL_Pattern";

		// date pattern evaluators

		private const string _emailTestPattern = @"^[\wÀ-ſ!\#\$%&'\*\+/=\?\^`\{\|}~-]+(?:\.[\wÀ-ſ!\#\$%&'\*\+/=\?\^`\{\|}~-]+)*[\wÀ-ſ!\#\$%&'\*\+/=\?\^`\{\|}~-]+@(?:[a-zA-Z0-9À-ſ](?:[a-zA-Z0-9À-ſ\-]*[a-zA-Z0-9À-ſ])?\.)+[a-zA-Z0-9À-ſ](?:[a-zA-Z0-9À-ſ\-]*[a-zA-Z0-9À-ſ])?$";
		private const string _iso8601DatePattern = @"\d{4})-(\d{2})-(\d{2})T(\d{2})\:(\d{2})\:(\d{2})[+-](\d{2})\:(\d{2})";
		/// <summary>
		/// Captures the digit run that ends the expression, so "Len(Value) &lt; 21" yields "21" and
		/// Create sets Length to 22.
		/// </summary>
		private const string _lengthTestPattern = @"^(?:len.*?(\d+))$";
		private const string _timePattern = @"(?:(?:([01]?\d|2[0-3]))?([0-5]?\d):)?([0-5]?\d)";
		/// <summary>
		/// Each hour, minute or second fragment is optional as a whole, so a generated time regex
		/// also accepts an omitted component.
		/// </summary>
		private const string _timeHours24Pattern = @"(?:([01]?\d|2[0-3]))?";
		private const string _timeHours12Pattern = @"(?:(0?\d|1[0-2]))?";
		private const string _timeMinuteSecondsPattern = @"([0-5]?\d)?";
		private const string _timeAmpmPattern = @"[APap][mM]";

		// custom format/pattern symbols

		private const string _longTimeSymbol = @"{Time}";
		private const string _shortTimeSymbol = @"{ShortTime}";
		private const string _shortDateSymbol = @"{ShortDate}";

		#endregion


		#region Fields

		private static readonly ILog _logger = typeof( ModelValidatorFactory ).Logger();
		/// <summary>
		/// Keys pair the two tables: a test pattern matched against a parser expression selects the
		/// regex stored under the same key here.
		/// </summary>
		private static readonly IDictionary<string, string> _expressionPatterns = new Dictionary<string, string> {
			{ "email", _emailTestPattern },
		};

		private static readonly IDictionary<string, string> _testPatterns = new Dictionary<string, string> {
			{ "email", "^emailsyntaxgueltig.*$" },
		};

		#endregion



		public static IOrgDataValidator Create(
			Field field,
			ValidationType validationType,
			CultureInfo culture,
			Autofac.ILifetimeScope scope)
		{
			// The setters below belong to the concrete class, so any other registered
			// implementation fails activation; this throw happens before the try and propagates.
			if( !( scope.Resolve<IOrgDataValidator>() is OrgDataValidator validator ) )
				throw new Microsoft.Practices.ServiceLocation.ActivationException();

			// Any exception from property access or parsing below is logged and turned into a null
			// result.
			try {
				validator.Culture = culture;
				validator.MemberName = field.Name;
				validator.ValidationMode = ValidationMode.XPathLike;
				validator.ValidationType = validationType;
				validator.ValueType = (Public.Model.OrgDataValueTypes)field.Type;
				switch( validationType ) {
					case ValidationType.MaxLength:
						// A MOBVAL_Length value that parses as an int wins, and break leaves the
						// outer switch; otherwise the type-based defaults below apply.
						if( field.Properties.IsItem( _mobValLength ) ) {
							if( int.TryParse( field.Properties[ _mobValLength ].Value?.ToString(), out int length ) ) {
								validator.Length = length;
								break;
							}
						}

						switch( field.Type ) {
							case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE:
								if( field.Properties.IsItem( _mobValEvalLength ) ) {
									validator.Length = ModelValidatorFactory.EvaluateFieldLength( field.Properties[ _mobValEvalLength ].Value?.ToString(), culture );
									// Only a positive evaluated length is kept; zero falls back to
									// the culture's short date. For en-US "M/d/yyyy" becomes
									// "xx/xx/yyyy", giving 10, which the Math.Min cap also allows.
									if( validator.Length > 0 ) break;
								}

								validator.Length = Math.Min( ModelValidatorFactory.EvaluateFieldLength( culture.DateTimeFormat.ShortDatePattern, culture ), 10 );
								validator.IsDateTime = true;
								break;

							case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BSTR:
								validator.Length = field.StringLength;
								// A string length of zero or less means no length validator at
								// all.
								if( validator.Length > 0 ) break;

								return null;

							default:
								return null;
						}

						break;

					case ValidationType.Pattern:
						// Pattern validation reads the length from the field's save-check parser
						// expression; without one, no validator is produced.
						ParserRequest pr = field.get_SaveCheckPrq();
						if( pr == null )
							return null;

						Match match = Regex.Match( pr.Expression, _lengthTestPattern, RegexOptions.IgnoreCase );
						if( match.Success && match.Groups.Count == 2 ) {
							// If the digits do not fit in an int, Length is left unset, but the
							// validator is still returned.
							if( int.TryParse( match.Groups[ 1 ].Value, out int i ) ) validator.Length = i + 1;
						} else {
							return null;
						}

						break;

					case ValidationType.ExpressionPattern:
						switch( field.Type ) {
							case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE:
								validator.Expression = ModelValidatorFactory.EvaluateDatePattern( field, culture );
								validator.Format = ModelValidatorFactory.EvaluateDateFormat( field, culture );
								validator.IsDateTime = true;
								break;

							case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BSTR:
								validator.Expression = EvaluateStringPattern( field );
								if( !string.IsNullOrEmpty( validator.Expression ) ) break;

								return null;

							default:
								return null;
						}

						break;

					case ValidationType.XPathEncode:
						// XPathEncode flags fields that cannot be written, while XPathEncodeNode
						// flags readable ones. Any other validation type only gets the common
						// settings.
						validator.BoolValue = !field.CanWrite;
						break;

					case ValidationType.XPathEncodeNode:
						validator.BoolValue = field.CanRead;
						break;
				}

				return validator;
			} catch( Exception e ) {
				_logger.Warn( e, "FAILED creating a {0} validator for {1}!", validationType, field.Name );
				return null;
			}
		}


		/// <summary>
		/// Checks the keys in the order Length, EvaluateLength, EvaluateFormat, EvaluatePattern,
		/// and returns 0 when none is present. A string MOBVAL_Length goes through Convert.ToInt32,
		/// and any other type throws. Unlike the string overload, expanded symbols count at their
		/// literal length: under en-US, "{ShortDate}" becomes "M/D/YYYY", which gives 8.
		/// </summary>
		public static int EvaluateFieldLength(
			Field field,
			CultureInfo culture)
		{
			string value = string.Empty;
			if( field.Properties.IsItem( _mobValLength ) ) {
				var obj = field.Properties[ _mobValLength ].Value;
				if( obj is int ) {
					return ( int ) obj;
				} else if( obj is string ) {
					return Convert.ToInt32( obj );
				} else {
					throw new InvalidCastException( "Value of MOBVAL_Length field must be either Int32 or String." );
				}
			} else if( field.Properties.IsItem( _mobValEvalLength ) ) {
				value = field.Properties[ _mobValEvalLength ].Value.ToString();
			} else if( field.Properties.IsItem( _mobValEvalFormat ) ) {
				value = field.Properties[ _mobValEvalFormat ].Value.ToString();
			} else if( field.Properties.IsItem( _mobValEvalPattern ) ) {
				value = field.Properties[ _mobValEvalPattern ].Value.ToString().Trim( '^', '$' );
			}

			return ReplaceSymbols( value, culture ).Length;
		}


		/// <summary>
		/// Expands symbols into raw culture patterns, then widens each standalone single-letter s,
		/// m, h or d to "xx" so that one-digit specifiers still count two characters. For example,
		/// en-US "{ShortTime}" becomes "h:mm tt", then "xx:mm tt", which gives 8.
		/// </summary>
		public static int EvaluateFieldLength(
			string value,
			CultureInfo culture)
		{
			string pattern =
				Regex.Replace(
					Regex.Replace(
						value,
						@"[{](\w+)[}]",
						m => {
							switch( m.Value ) {
								case _shortDateSymbol:
									return culture.DateTimeFormat.ShortDatePattern;
								case _longTimeSymbol:
									return culture.DateTimeFormat.LongTimePattern;
								case _shortTimeSymbol:
									return culture.DateTimeFormat.ShortTimePattern;
								default:
									return "";
							}
						} ),
					@"\b\w{1}\b",
					m => {
						switch( m.Value.ToLowerInvariant() ) {
							case "s":
							case "m":
							case "h":
							case "d":
								return "xx";
							default:
								return m.Value;
						}
					} );

			return pattern.Length;
		}


		/// <summary>
		/// MOBVAL_Format is returned as stored. Otherwise the first of EvaluateFormat,
		/// EvaluateLength or EvaluatePattern (with ^ and $ stripped) is expanded, and the result is
		/// an empty string when none exists. Note that this order differs from EvaluateFieldLength.
		/// </summary>
		public static string EvaluateDateFormat(
			Field field,
			CultureInfo culture)
		{
			string value = string.Empty;

			if( field.Properties.IsItem( _mobValFormat ) ) {
				return field.Properties[ _mobValFormat ].Value.ToString();
			} else if( field.Properties.IsItem( _mobValEvalFormat ) ) {
				value = field.Properties[ _mobValEvalFormat ].Value.ToString();
			} else if( field.Properties.IsItem( _mobValEvalLength ) ) {
				value = field.Properties[ _mobValEvalLength ].Value.ToString();
			} else if( field.Properties.IsItem( _mobValEvalPattern ) ) {
				value = field.Properties[ _mobValEvalPattern ].Value.ToString().Trim( '^', '$' );
			}

			return string.IsNullOrEmpty( value ) ? string.Empty : ReplaceSymbols( value, culture );
		}


		/// <summary>
		/// The short date is upper-cased while the time patterns keep their case. For example,
		/// de-DE "dd.MM.yyyy" becomes "DD.MM.YYYY".
		/// </summary>
		private static string ReplaceSymbols(
			string value,
			CultureInfo culture)
		{
			return Regex.Replace(
				value,
				@"[{](\w+)[}]",
				m => {
					switch( m.Value ) {
						case _shortDateSymbol:
							return culture.DateTimeFormat.ShortDatePattern.ToUpperInvariant();
						case _longTimeSymbol:
							return culture.DateTimeFormat.LongTimePattern;
						case _shortTimeSymbol:
							return culture.DateTimeFormat.ShortTimePattern;
						default:
							return "";
					}
				} );
		}


		/// <summary>
		/// Unlike the other expanders, this one turns symbols into regex fragments. Text around the
		/// symbols, including ^ and $, stays as written. With neither pattern key present, the
		/// culture's short date regex is used.
		/// </summary>
		public static string EvaluateDatePattern(
			Field field,
			CultureInfo culture)
		{
			if( field.Properties.IsItem( _mobValPattern ) ) {
				return field.Properties[ _mobValPattern ].Value?.ToString();
			} else if( field.Properties.IsItem( _mobValEvalPattern ) ) {
				string value = field.Properties[ _mobValEvalPattern ].Value.ToString();

				return Regex.Replace(
					value,
					@"[{](\w+)[}]",
					m => {
						switch( m.Value ) {
							case _shortDateSymbol:
								return EvaluateShortDatePattern( culture );
							case _longTimeSymbol:
								return EvaluateTimePattern( culture.DateTimeFormat.LongTimePattern );
							case _shortTimeSymbol:
								return EvaluateTimePattern( culture.DateTimeFormat.ShortTimePattern );
							default:
								return "";
						}
					} );
			}

			return EvaluateShortDatePattern( culture );
		}


		private static string EvaluateTimePattern( string format )
		{
			// time format may contain custom format specifiers, therefore we need to check character wise:
			// - h will be 1-2 digits only
			// - m and s can be one or two digits, but may only me written as one digit if placed amount another digit, so we ignore this

			// during conversion, replace the time spearator to ensure it's properly escaped later
			format = Regex.Replace( format, @"\:", @"\:" );

			// Known runs become optional digit groups, and any other run, such as "hhh", stays
			// literal. For example, "HH:mm:ss" yields the 24-hour group, "\:", a minute group,
			// "\:" and a second group.
			return Regex.Replace(
				format,
				@"([hHmst]+)",
				m => {
					switch( m.Value ) {
						case @"h":
						case @"hh":
							return _timeHours12Pattern;
						case @"H":
						case @"HH":
							return _timeHours24Pattern;
						case @"m":
						case @"mm":
						case @"s":
						case @"ss":
							return _timeMinuteSecondsPattern;
						case @"tt":
							return _timeAmpmPattern;
						default:
							return m.Value;
					}
				} );
		}


		private static string EvaluateShortDatePattern( CultureInfo culture )
		{
			// small quirk it allows 1-2 digit days and months to be written with 2 digits
			// better this than having to check for correct leap year days and different month lengths
			string date = culture.DateTimeFormat.DateSeparator;
			// Splits on every character of the separator, so a multi-character separator splits at
			// each of its characters.
			string[] components = culture.DateTimeFormat.ShortDatePattern.Split( date.ToCharArray() );

			StringBuilder sb = new StringBuilder();
			foreach( string component in components ) {
				if( sb.Length > 0 ) {
					sb.Append( @"\" );
					sb.Append( date );
				}

				// Year parts demand exactly their width, while other parts allow 1 digit up to
				// max(width, 2). For en-US this gives \d{1,2}\/\d{1,2}\/\d{4,4}.
				sb.AppendFormat( @"\d{{{0},{1}}}", component.ToLowerInvariant().First() == 'y' ? component.Length : 1, component.Length > 1 ? component.Length : 2 );
			}

			return sb.ToString();
		}



		#region Internal


		/// <summary>
		/// Returns null without a parser expression, and the regex of the first matching test
		/// pattern (compared case-insensitively) when one matches. With no match it returns an
		/// empty string, which Create rejects just as it rejects null.
		/// </summary>
		private static string EvaluateStringPattern(
			Field field)
		{
			ParserRequest pr = field.get_SaveCheckPrq();
			if( pr == null )
				return null;

			string expression = pr.Expression;
			if( string.IsNullOrEmpty( expression ) )
				return null;

			foreach( KeyValuePair<string, string> regexTestPattern in _testPatterns ) {
				if( Regex.Match( expression, regexTestPattern.Value, RegexOptions.IgnoreCase ).Success ) {
					return _expressionPatterns[ regexTestPattern.Key ];
				}
			}

			return "";
		}

		#endregion
	}
}
