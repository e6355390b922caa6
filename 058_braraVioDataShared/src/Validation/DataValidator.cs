/*
 * Abstract base for value validators that carry bounds, a pattern, a mode and an error message,
 * and that can be read back from JSON by their embedded type name. Each subclass implements
 * Validate. The shown subclasses store their typed bounds in the shared MinFloat/MaxFloat or
 * MinNumeric/MaxNumeric fields. Clone creates a new instance of the runtime type and copies the
 * configuration. CreateFromJson reads the "$type" entry to choose the concrete type before
 * deserializing.
 */
using System;
using System.Runtime.Serialization;
using Autofac;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.Validation;

namespace braraVio.Data.Shared.Validation
{
    [Serializable]
    [DataContract]
    public abstract class DataValidator : BaseWithModificationInfo, IDataValidator
    {
        #region Fields

        private string _errorMessage;
        private braraVio.Data.Contracts.Validation.ValidationMode _validationMode;
        private ValidationType _validationType;
        private bool _isReadonly;
        private bool? _isValid;
        private Guid _referenceObjectId;
        private double? _maxFloat;
        private double? _minFloat;
        private long? _maxNumeric;
        private long? _minNumeric;
        private string _pattern;
        private object _value;
        private string _name1;

        #endregion
        #region Overrides of BaseWithModificationInfo

        /// <summary>
        /// Name is not supported here: both reading and writing throw NotSupportedException, so
        /// code that touches Name through a validator fails.
        /// </summary>
        [field: NonSerialized]
        [JsonIgnore]
        public override string Name
        {
            get => throw new NotSupportedException();
            set => throw new NotSupportedException();
        }

        #endregion


        /// <summary>
        /// Each subclass decides how value is converted and compared; the shown range validators
        /// ignore referenceValue.
        /// </summary>
        public abstract bool Validate(object value, object referenceValue = null);

        #region IDataValidator

        [field: NonSerialized]
        [JsonIgnore]
        public string Discriminator { get; protected set; }

        [JsonProperty]
        public string ErrorMessage
        {
            get => _errorMessage;
            set
            {
                SetPropertyValue(ref _errorMessage, value);
            }
        }

        [JsonProperty]
        public bool IsReadonly
        {
            get => _isReadonly;
            set
            {
                SetPropertyValue(ref _isReadonly, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public bool? IsValid
        {
            get => _isValid;

            protected set
            {
                SetPropertyValue(ref _isValid, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public double? MaxFloat
        {
            get => _maxFloat;
            set
            {
                SetPropertyValue(ref _maxFloat, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public double? MinFloat
        {
            get => _minFloat;
            set
            {
                SetPropertyValue(ref _minFloat, value);
            }
        }
        [field: NonSerialized]
        [JsonIgnore]
        public long? MaxNumeric
        {
            get => _maxNumeric;
            set
            {
                SetPropertyValue(ref _maxNumeric, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public long? MinNumeric
        {
            get => _minNumeric;
            set
            {
                SetPropertyValue(ref _minNumeric, value);
            }
        }
        [JsonProperty]
        public string Pattern
        {
            get => _pattern;
            set
            {
                SetPropertyValue(ref _pattern, value);
            }
        }

        [field: NonSerialized]
        [JsonIgnore]
        public Guid ReferenceObjectId
        {
            get => _referenceObjectId;
            set
            {
                SetPropertyValue(ref _referenceObjectId, value);
            }
        }

        /// <summary>
        /// StringEnumConverter writes the enum member name instead of its number, and reads that
        /// name back.
        /// </summary>
        [JsonProperty]
        [JsonConverter(typeof(Newtonsoft.Json.Converters.StringEnumConverter))]
        public braraVio.Data.Contracts.Validation.ValidationMode ValidationMode
        {
            get => _validationMode;
            set
            {
                SetPropertyValue(ref _validationMode, value);
            }
        }

        [JsonProperty]
        [JsonConverter(typeof(Newtonsoft.Json.Converters.StringEnumConverter))]
        public ValidationType ValidationType
        {
            get => _validationType;
            set
            {
                SetPropertyValue(ref _validationType, value);
            }
        }
        [field: NonSerialized]
        [JsonIgnore]
        public virtual object Value
        {
            get => _value;
            set
            {
                SetPropertyValue(ref _value, value);
            }
        }

        #endregion

        /// <summary>
        /// The runtime type is resolved from the current Autofac scope when it is registered there;
        /// otherwise it is created through its parameterless constructor. For the shown subclasses,
        /// that constructor gives the clone a fresh ObjectId.
        /// </summary>
        public virtual object Clone()
        {
            var clone = ComponentFactory.CurrentScope.IsRegistered(GetType())
                ? ComponentFactory.CurrentScope.Resolve(GetType()) as DataValidator
                : Activator.CreateInstance(GetType()) as DataValidator;

            // Throws when resolution returns null or an object that is not a DataValidator. The
            // copies below overwrite whatever the subclass constructor set, such as
            // ValidationType. Value and IsValid are not copied.
            if (clone == null) throw new InvalidOperationException();
            clone.ErrorMessage = _errorMessage;
            clone.ValidationMode = _validationMode;
            clone.ValidationType = _validationType;
            clone.IsReadonly = _isReadonly;
            clone.ReferenceObjectId = _referenceObjectId;
            clone.MaxFloat = _maxFloat;
            clone.MinFloat = _minFloat;
            clone.MaxNumeric = _maxNumeric;
            clone.MinNumeric = _minNumeric;
            clone.Pattern = _pattern;
            return clone;
        }

        /// <summary>
        /// NullValueHandling.Ignore leaves out null members. TypeNameHandling.Objects writes a
        /// "$type" entry for each object, which is the entry CreateFromJson needs.
        /// </summary>
        public static Newtonsoft.Json.JsonSerializerSettings DefaultSerializerSettings = new JsonSerializerSettings
        {
            NullValueHandling = NullValueHandling.Ignore,
            TypeNameHandling = TypeNameHandling.Objects
        };

        public static IDataValidator CreateFromJson(string jsonString)
        {
            // JObject.Parse throws when the text is not valid JSON or is not a JSON object.
            using (var jsonReader = JObject.Parse(jsonString).CreateReader())
            {
                var jToken = JToken.Load(jsonReader)["$type"];
                // Returns null when "$type" is missing or is not a plain value.
                if (!(jToken is JValue typeElement)) return null;
                var typename = typeElement.Value<string>();
                var validatorType = Type.GetType(typename);
                // Returns null when the type name cannot be resolved or the type does not
                // implement IDataValidator. Otherwise the whole string is deserialized into that
                // concrete type, using default serializer settings.
                if (validatorType == null || !typeof(IDataValidator).IsAssignableFrom(validatorType)) return null;
                return JsonConvert.DeserializeObject(jsonString, validatorType) as IDataValidator;
            }
        }

        #region Construction

        /// <summary>
        /// Subclasses pass the identity, which is stored as the inherited ObjectId.
        /// </summary>
        protected DataValidator(Guid objectId)
        {
            ObjectId = objectId;
        }

        #endregion
    }
}
