using System.Runtime.Serialization;

namespace braraVio.OrgDataFacade.Public.Model.Validation
{
  /// <summary>
  /// Defines the validator type. 
  /// </summary>
  [DataContract]
  public enum ValidationType
  {
    /// <summary>
    /// A value to check the maximum length of a string. 
    /// Corresponds to a 900 command.
    /// </summary>
    [EnumMember]
    MaximumLengthValidation = 0,
    /// <summary>
    /// A value to check the minimum length of a string.
    /// Corresponds to a 901 command.
    /// </summary>
    [EnumMember]
    MinimumLengthValidation = 1,
    /// <summary>
    /// A value to check a relational expression.
    /// Corresponds to a R command.
    /// </summary>
    [EnumMember]
    PatternValidation = 2,
    /// <summary>
    /// A value to determine whether a field value is readonly.
    /// Corresponds to the ReadonlyCommand.
    /// </summary>
    [EnumMember]
    ReadonlyValidator = 3,
    /// <summary>
    /// A value to determine whether a field value is visible.
    /// Corresponds to the VisibilityCommand.
    /// </summary>
    [EnumMember]
    VisibilityValidator = 4,
    /// <summary>
    /// A value to check a regular expression (e-mail syntax, a date or time pattern).
    /// </summary>
    [EnumMember]
    ExpressionPattern = 5,
    MaxLength = MaximumLengthValidation,
    Pattern = PatternValidation,
    XPathEncode = ReadonlyValidator,
    XPathEncodeNode = VisibilityValidator
  }
}
