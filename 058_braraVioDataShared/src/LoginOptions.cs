/*
 * Stores string options by name for a login. The indexer and Add both insert or overwrite, while
 * reading a missing name throws ArgumentException rather than returning null. The class is marked
 * Serializable.
 */
using System;
using System.Collections.Generic;
using braraVio.Data.Contracts;

namespace braraVio.Data.Shared
{
    [Serializable]
    public class LoginOptions : ILoginOptions
    {
        /// <summary>
        /// This is the option name under which feature codes are stored.
        /// </summary>
        public const string FeatureCodesTag = "FeatureCodes";
        private readonly IDictionary<string, string> _options = new Dictionary<string, string>();

        #region ILoginOptions Members

        public string this[string name]
        {
            get { return GetOption(name); }
            set { SetOption(name, value); }
        }

        public void Add(string name, string value)
        {
            SetOption(name, value);
        }

        public string Remove(string name)
        {
            // The value is read before removal, so removing a name that is not present throws
            // instead of returning null.
            string value = GetOption(name);
            _options.Remove(name);
            return value;
        }

        #endregion

        #region Public Methods

        public string GetOption(string name)
        {
            // The dictionary uses the default comparer, so names are case-sensitive, and a null
            // name throws from ContainsKey.
            if (!_options.ContainsKey(name))
            {
                throw new ArgumentException();
            }

            return _options[name];
        }

        public void SetOption(string name, string value)
        {
            if (_options.ContainsKey(name))
            {
                _options[name] = value;
                return;
            }

            _options.Add(name, value);
        }

        #endregion
    }
}
