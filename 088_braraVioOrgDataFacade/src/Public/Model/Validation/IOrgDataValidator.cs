/*
 * Describes one validation rule for a member: its type, mode, value type, expression, operation,
 * length, format, error message and key, plus culture. Validate checks a value against the rule
 * and returns a bool, and the rule can be written as JSON, to a JsonTextWriter or to bytes.
 */
using System.Globalization;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model.Validation
{
  /// <summary>
  /// These attributes name the enum types of the ValidationMode, ValidationType and ValueType
  /// members.
  /// </summary>
  [ServiceKnownType(typeof(ValidationMode))]
  [ServiceKnownType(typeof(ValidationType))]
  [ServiceKnownType(typeof(OrgDataValueTypes))]
  
  public interface IOrgDataValidator {
    #region Properties

    [DataMember]
    bool BoolValue {
      get;
    }

    [DataMember]
    CultureInfo Culture {
      get;
    }

    [DataMember]
    string ErrorMessage {
      get;
    }

    [DataMember]
    int ErrorMessageKey {
      get;
    }

    [DataMember]
    string Expression {
      get;
    }

    /// <summary>
    /// Format is the only settable member; every other property is read-only.
    /// </summary>
    [DataMember]
    string Format {
      get;
      set;
    }

    [DataMember]
    bool IsDateTime {
      get;
    }

    [DataMember]
    int Length {
      get;
    }

    [DataMember]
    string MemberName {
      get;
    }

    [DataMember]
    string Operation {
      get;
    }

    [DataMember]
    ValidationMode ValidationMode {
      get;
    }

    [DataMember]
    ValidationType ValidationType {
      get;
    }

    [DataMember]
    OrgDataValueTypes ValueType {
      get;
    }
    #endregion

    /// <summary>
    /// SerializeToJson writes into a writer supplied by the caller, while ToJson returns a string.
    /// </summary>
    void SerializeToJson(JsonTextWriter writer);

    byte[] ToBinaryArray();

    string ToJson();

    bool Validate(object value);
  }

}
