/*
 * Holds one setting as plain strings: the namespace and name that identify it, its scope, the type
 * name of the value it was stored from, the value text and an optional comment. AppSettings
 * creates these objects, looks them up and serializes them to JSON.
 */
namespace braraVio.Data.Shared {
    using System;

    using braraVio.Data.Contracts;

    #region Type: AppSetting

    public class AppSetting : IAppSetting {
        private string _comment;
        /// <inheritdoc />
        public string Comment { get { return _comment; } set { _comment = value; } }

        private string _nameSpace;
        /// <inheritdoc />
        public string NameSpace { get { return _nameSpace; } set { _nameSpace = value; } }

        private string _name;
        /// <inheritdoc />
        public string Name { get { return _name; } set { _name = value; } }

        private AppSettingsScope _scope;
        /// <inheritdoc />
        public AppSettingsScope Scope { get { return _scope; } set { _scope = value; } }

        private string _valueType;
        /// <inheritdoc />
        public string ValueType { get { return _valueType; } set { _valueType = value; } }

        private string _value;
        /// <inheritdoc />
        public string Value { get { return _value; } set { _value = value; } }

        #region Overrides

        /// <inheritdoc />
        public override string ToString() {
            // Comment is not part of the text. For example, a User setting Width stored from the
            // Int32 800 gives "AppSetting: User|Width|Int32|800".
            return String.Format("AppSetting: {0}|{1}|{2}|{3}", Scope, Name, ValueType, Value);
        }

        #endregion
    }

    #endregion
}
