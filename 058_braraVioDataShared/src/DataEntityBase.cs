/*
 * Serves as the base entity that carries a name, an object Guid and an integer id, and reads and
 * writes itself as Newtonsoft JSON. Every setter goes through SetPropertyValue from
 * DataEntityBehavior, so a changed value raises PropertyChanged and, on a tracked entity, sets
 * IsModified. ParseJson fills the existing instance with notifications suspended and then clears
 * IsModified. ToJson writes type names unless the caller passes other settings. UniqueId is never
 * serialized, and its zero value is what IsNew tests.
 */
using System;
using Newtonsoft.Json;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Shared
{
    public abstract class DataEntityBase : DataEntityBehavior, IDataEntityBase
    {

        /// <summary>
        /// This is a static, writable field shared by every entity, so changing it alters all
        /// ToJson calls made without settings and the null handling that ParseJson uses by default.
        /// </summary>
        public static JsonSerializerSettings DefaultSerializerSettings = new JsonSerializerSettings
                                                                             {                                                                                 
                                                                                 NullValueHandling = NullValueHandling.Ignore,
                                                                                 TypeNameHandling = TypeNameHandling.Objects,
                                                                                 TypeNameAssemblyFormatHandling =
                                                                                     TypeNameAssemblyFormatHandling.Simple
                                                                                    
                                                                             };

        protected string _name;
        protected Guid _objectId;
        protected int _uniqueId;


        [JsonIgnore]
        public virtual bool IsNew
        {
            // The entity counts as new until a non-zero UniqueId is assigned, since 0 is the int
            // default.
            get { return UniqueId == default(int); }
        }


        [JsonProperty]
        public virtual string Name
        {
            get { return _name; }
            set { SetPropertyValue(ref _name, value); }
        }

        [JsonProperty]
        public virtual Guid ObjectId
        {
            get { return _objectId; }
            set { SetPropertyValue(ref _objectId, value); }
        }

        [JsonIgnore]
        public virtual int UniqueId
        {
            get { return _uniqueId; }
            set { SetPropertyValue(ref _uniqueId, value); }
        }

        #region IDataEntityBase Members

        public virtual object Clone()
        {
            // This is a shallow copy: reference fields, including the PropertyChanged subscriber
            // list held by the base class, are shared with the original.
            return MemberwiseClone();
        }

        #endregion

        #region IJsonSerializable Members

        public virtual void ParseJson(string jsonString, JsonSerializerSettings serializerSettings = null)
        {
            if (serializerSettings == null)
            {
                // The default parse settings keep the shared null handling but set
                // TypeNameHandling to None, so type names in the JSON are not used when
                // populating.
                serializerSettings = new JsonSerializerSettings
                                         {
                                             NullValueHandling = DefaultSerializerSettings.NullValueHandling,
                                             TypeNameHandling = TypeNameHandling.None
                                         };
            }

            try
            {
                // Suspending first stops the setters called by PopulateObject from raising
                // PropertyChanged, and the finally block resumes notifications even when the JSON
                // fails to parse.
                SuspendPropertyChanged();
                JsonConvert.PopulateObject(jsonString, this, serializerSettings);
                // Setters called during population mark a tracked entity as modified, so this
                // reset makes freshly loaded data count as unchanged.
                IsModified = false;
                
            }
            finally
            {
                ResumePropertyChanged();
            }
        }

        public virtual string ToJson(JsonSerializerSettings serializerSettings = null)
        {
            if (serializerSettings == null)
            {
                serializerSettings = DefaultSerializerSettings;
            }
            return JsonConvert.SerializeObject(this, serializerSettings);
        }

        #endregion

        #region Ctors

        /// <summary>
        /// Json.NET uses this parameterless constructor and then fills the properties.
        /// </summary>
        [JsonConstructor]
        protected DataEntityBase() { }

        protected DataEntityBase(Guid objectId)
        {
            // Writing the field directly raises no notification and leaves the modified flag
            // untouched.
            _objectId = objectId;
        }

        #endregion
    }
}
