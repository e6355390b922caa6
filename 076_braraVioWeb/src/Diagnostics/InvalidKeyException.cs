namespace braraVio.Web.Diagnostics {
    /// <summary>
    ///     Represents an exception which is thrown when data could not be evaluated to a key.
    /// </summary>
    public class InvalidKeyException : BraraVioDataWebException {
        public InvalidKeyException() : base("Invalid key data") { }

        /// <summary>
        /// The key is quoted in the message, so a null key shows as ''.
        /// </summary>
        public InvalidKeyException(string key)
            : base($"The data provided could not be evaluated to a key: '{key}'") {
            Key = key;
        }

        public string Key { get; set; }
    }
}
