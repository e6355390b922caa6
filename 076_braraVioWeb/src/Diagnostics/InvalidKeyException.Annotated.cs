using System.Diagnostics.CodeAnalysis;

namespace braraVio.Web.Diagnostics
{
    /// <summary>
    ///     Exception for invalid key data.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class InvalidKeyException : BraraVioDataWebException
    {
        #region Public

        /// <summary>
        ///     Gets the key.
        /// </summary>
        /// <value>The key.</value>
        public string Key { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="InvalidKeyException" /> class.
        /// </summary>
        public InvalidKeyException()
            : base("Invalid key data")
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="InvalidKeyException" /> class.
        /// </summary>
        /// <param name="key">The key.</param>
        public InvalidKeyException(string key)
            : base($"The data provided could not be evaluated to a key: '{key}'")
        {
            // Key keeps the raw argument; a null key shows as empty quotes in the message.
            Key = key;
        }

        #endregion
    }

    /// <summary>
    ///     Exception, when no user found.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class NoBraraVioDataUserException : BraraVioDataWebException
    {
        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="NoBraraVioDataUserException" /> class.
        /// </summary>
        public NoBraraVioDataUserException()
            : base("No user found")
        {
        }

        #endregion
    }

    /// <summary>
    ///     Exception, no main database server found.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class NoBraraVioDbServerInstance : BraraVioDataWebException
    {
        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="NoBraraVioDbServerInstance" /> class.
        /// </summary>
        public NoBraraVioDbServerInstance()
            : base(
                "No OrgDbServer instance has been found in the OrgDataWeb database. Is the connection string valid?")
        {
        }

        #endregion
    }
}
