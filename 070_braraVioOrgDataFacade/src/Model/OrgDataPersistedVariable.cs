using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using log4net;
using braraVio.Common;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Extensions.Core;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.OrgDataFacade.Public.Proxy;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using braraVio.OrgDataFacade.ComponentModel;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A wrapper/extension class for the native PersistVar instance.
    /// </summary>
    [Serializable]
    [DataContract]
    [KnownType(typeof(OrgDbPersistVarEnum))]
    [KnownType(typeof(OrgDataValueTypes))]
    public class OrgDataPersistedVariable : IOrgDataPersistedVariable
    {
        #region Private Fields

        /// <summary>
        /// One logger shared by all instances of this type.
        /// </summary>
        private static readonly ILog _logger = typeof(OrgDataPersistedVariable).Logger();

        #endregion Private Fields

        #region Public Properties

        /// <summary>
        /// Gets a value indicating whether [can write].
        /// </summary>
        /// <value>
        /// <c>true</c> if [can write]; otherwise, <c>false</c>.
        /// </value>
        public bool CanWrite { get; set; }

        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        /// <value>
        /// The comment.
        /// </value>
        public string Comment { get; set; }

        /// <summary>
        /// Gets the index of the item.
        /// </summary>
        /// <value>
        /// The index of the item.
        /// </value>
        public int ItemIndex { get; private set; }

        /// <summary>
        /// Gets or sets the name of the value to store into the PersistVar.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets the unique ID of the PersistVar.
        /// </summary>
        public string Oid { get; private set; }

        /// <summary>
        /// Gets or sets the options which control behaviors such as adding only if not existing.
        /// </summary>
        public OrgDbPersistVarEnum Options { get; set; }

        /// <summary>
        /// Gets the data type of the PersistVar. The setter accepts <see cref="OrgDataValueTypes" />.
        /// Supported types are string, double, DateTime and bool.
        /// /// The getter returns the result as a <see cref="OrgDataValueTypes" /> ,the setter has to be called with this type as well.
        /// </summary>
        public OrgDataValueTypes Type { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [used in index].
        /// </summary>
        /// <value>
        /// <c>true</c> if [used in index]; otherwise, <c>false</c>.
        /// </value>
        public bool UsedInIndex { get; private set; }

        /// <summary>
        /// Holds the value to store as an Object
        /// </summary>
        public object Value { get; set; }

        /// <summary>
        /// Gets or sets the value as an array if PersistVar is an array.
        /// <para>
        /// Only used for serialization.
        /// </para>
        /// </summary>
        /// <value>
        /// The value as array.
        /// </value>
        [JsonIgnore]
        public Array ValueAsArray { get; private set; }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Creates a new instance of <see cref="OrgDataPersistedVariable" /> using a JSON string.
        /// </summary>
        /// <param name="jsonString">The JSON string.</param>
        /// <returns>
        /// A new instance of <see cref="IOrgDataPersistedVariable" />.
        /// </returns>
        public static IOrgDataPersistedVariable CreateFrom(string jsonString)
        {
            // JSON arrays arrive as JArray inside Value, so typed arrays are rebuilt below into
            // ValueAsArray.
            _logger.Debug("Creating a OrgDataPersistedVariable instance from JSON");

            try
            {
                var result = JsonConvert.DeserializeObject<OrgDataPersistedVariable>(jsonString);

                // Array is a flag combined with the element type; the switch below handles Bool,
                // String, DateTime, Double and Long.
                if ((result.Type & OrgDataValueTypes.Array) == OrgDataValueTypes.Array)
                {
                    _logger.Debug("Mapping ValueAsArray...");

                    var jArray = result.Value as JArray;

                    // XOR clears the Array flag and leaves the element type. This is only correct
                    // because the flag was tested as set just above.
                    var typeOriginalType = result.Type ^ OrgDataValueTypes.Array; // Handle arrays right.

                    switch (typeOriginalType)
                    {
                        case OrgDataValueTypes.Bool:
                            // A null Value or a non-array token gives an empty typed array, so
                            // ValueAsArray is never null for the handled element types.
                            result.ValueAsArray = result.Value != null && jArray != null ? result.ValueAsArray = jArray.ToObject<bool[]>() : new bool[0];

                            break;

                        case OrgDataValueTypes.String:
                            result.ValueAsArray = result.Value != null && jArray != null ? result.ValueAsArray = jArray.ToObject<string[]>() : new string[0];

                            break;

                        case OrgDataValueTypes.DateTime:
                            result.ValueAsArray = result.Value != null && jArray != null ? result.ValueAsArray = jArray.ToObject<DateTime[]>() : new DateTime[0];

                            break;

                        case OrgDataValueTypes.Double:
                            result.ValueAsArray = result.Value != null && jArray != null ? result.ValueAsArray = jArray.ToObject<double[]>() : new double[0];

                            break;

                        case OrgDataValueTypes.Long:
                            result.ValueAsArray = result.Value != null && jArray != null ? result.ValueAsArray = jArray.ToObject<long[]>() : new long[0];

                            break;

                        default:
                            // Any other element type leaves ValueAsArray unset (null).
                            break;
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                // The error is logged and rethrown, so callers still see the failure.
                _logger.Error(e, "FAILED de-serializing from binary array!");

                throw;
            }
        }

        /// <summary>
        /// Creates a new instance of <see cref="OrgDataPersistedVariable" /> using a binary array.
        /// </summary>
        /// <param name="array">The binary array.</param>
        /// <returns>
        /// A new instance of <see cref="IOrgDataPersistedVariable" />.
        /// </returns>
        public static IOrgDataPersistedVariable CreateFrom(byte[] array)
        {
            _logger.Debug("Creating an instance from a binary array");

            // The binder limits which types the formatter may instantiate from the byte stream.
            var bf = new BinaryFormatter { Binder = new PersistedVariableBinder() };

            try
            {
                using (var ms = new MemoryStream(array))
                {
                    var obj = bf.Deserialize(ms) as OrgDataPersistedVariable;

                    // Data that deserialises to some other allowed type is rejected here instead
                    // of returning null.
                    if (obj == null) { throw new InvalidCastException("FAILED creating an instance of type 'PersistVar'!"); }

                    if ((obj.Type & OrgDataValueTypes.Array) == OrgDataValueTypes.Array)
                    {
                        _logger.Debug("Mapping ValueAsArray...");

                        // XOR clears the Array flag, as in the JSON path.
                        var typeOriginalType = obj.Type ^ OrgDataValueTypes.Array; // Handle arrays right.

                        switch (typeOriginalType)
                        {
                            case OrgDataValueTypes.Bool:
                                // ToArray copies the array, so ValueAsArray does not share storage
                                // with Value. A wrong runtime type gives an empty array.
                                obj.ValueAsArray = obj.Value != null && obj.Value is bool[] ? ((bool[])obj.Value).ToArray() : new bool[0];

                                break;

                            case OrgDataValueTypes.String:
                                obj.ValueAsArray = obj.Value != null && obj.Value is string[] ? ((string[])obj.Value).ToArray() : new string[0];

                                break;

                            case OrgDataValueTypes.DateTime:
                                obj.ValueAsArray = obj.Value != null && obj.Value is DateTime[] ? ((DateTime[])obj.Value).ToArray() : new DateTime[0];

                                break;

                            case OrgDataValueTypes.Double:
                                obj.ValueAsArray = obj.Value != null && obj.Value is double[] ? ((double[])obj.Value).ToArray() : new double[0];

                                break;

                            case OrgDataValueTypes.Long:
                                obj.ValueAsArray = obj.Value != null && obj.Value is long[] ? ((long[])obj.Value).ToArray() : new long[0];

                                break;
                        }
                    }

                    return obj;
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED de-serializing from binary array!");

                throw;
            }
        }

        /// <summary>
        /// Creates a new empty instance of <see cref="OrgDataPersistedVariable" />.
        /// </summary>
        public OrgDataPersistedVariable()
        {
        }

        /// <summary>
        /// Creates a new instance of <see cref="OrgDataPersistedVariable" /> using a PersistVar instance.
        /// </summary>
        /// <param name="pvar">The PersistVar instance.</param>
        public OrgDataPersistedVariable(PersistVar pvar)
        {
            // The name given in the guard message is "PersistVar", not the parameter name.
            Guard.ArgumentNotNull(pvar, "PersistVar");

            CanWrite = pvar.CanWrite;
            ItemIndex = pvar.ItemIndex;
            Name = pvar.Name;
            Options = pvar.Options;
            UsedInIndex = pvar.UsedInIndex;
            Value = pvar.Value;

            // Each unit of Oid holds two bytes, low byte first. Exactly 16 bytes (8 chars) is taken as a raw GUID and
            // formatted; any other length keeps the original string.
            var oidByte = pvar._Oid.SelectMany(c => new[] { (byte)c, (byte)(c >> 8) }).ToArray();
            Oid = oidByte.Length == 16 ? new Guid(oidByte).ToStringWithoutBraces() : pvar._Oid;

            // The cast goes through int, so the numeric values of both enums must stay aligned.
            var tmpType = (int)pvar.Type;
            Type = (OrgDataValueTypes)tmpType;

            // Value is passed as a single params element, giving a one-item List<object>. The
            // result is discarded and ValueAsArray is not set here.
            if ((Type & OrgDataValueTypes.Array) == OrgDataValueTypes.Array) { CreateList(Value); }
        }

        /// <summary>
        /// Drops the variable. Not supported by this wrapper.
        /// </summary>
        public void Drop()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Selects the specified variable by value. Not supported by this wrapper.
        /// </summary>
        /// <param name="varValue">The object containing the value.</param>
        public void Select(object varValue)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Selects the specified variable by index. Not supported by this wrapper.
        /// </summary>
        /// <param name="index">The index.</param>
        public void SelectIndex(int index)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Converts this instance to its binary array representation.
        /// </summary>
        /// <returns>The instance as an binary array.</returns>
        public byte[] ToBinaryArray()
        {
            // No binder is needed when writing; CreateFrom(byte[]) applies the type restriction on
            // read.
            var bf = new BinaryFormatter();

            try
            {
                using (var ms = new MemoryStream())
                {
                    // Serialises the whole object graph, so Value must hold serializable types for
                    // this call to succeed.
                    bf.Serialize(ms, this);

                    return ms.ToArray();
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED serializing to binary array!");

                throw;
            }
        }

        /// <summary>
        /// Converts this instance to its JSON representation.
        /// </summary>
        /// <returns>The instance as an JSON string.</returns>
        public string ToJson()
        {
            try
            {
                // ValueAsArray is [JsonIgnore], so only Value carries the array contents in JSON.
                return JsonConvert.SerializeObject(this);
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED serializing to JSON string!");

                throw;
            }
        }

        #endregion Public Methods

        #region Private Methods

        private static List<T> CreateList<T>(params T[] elements)
        {
            return new List<T>(elements);
        }

        #endregion Private Methods

        #region Nested Types

        /// <summary>
        /// Restricts binary de-serialization to the types a persisted variable can hold.
        /// </summary>
        private sealed class PersistedVariableBinder : SerializationBinder
        {
            public override System.Type BindToType(string assemblyName, string typeName)
            {
                // Passing false makes an unknown type return null instead of throwing, and null is
                // then refused below.
                var type = System.Type.GetType($"{typeName}, {assemblyName}", false);
                // For an array type, the element type decides whether it is allowed. Example:
                // long[] is checked as long.
                var elementType = type != null && type.IsArray ? type.GetElementType() : type;

                // Allowed types are primitives, enums, string, DateTime, decimal, object and this
                // class, plus arrays of any of these.
                if (elementType != null && (elementType.IsPrimitive || elementType.IsEnum || elementType == typeof(string) || elementType == typeof(DateTime) || elementType == typeof(decimal) || elementType == typeof(object) || elementType == typeof(OrgDataPersistedVariable)))
                {
                    return type;
                }

                throw new SerializationException($"Type '{typeName}' is not allowed.");
            }
        }

        #endregion Nested Types
    }
}
