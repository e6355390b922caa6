using System;

namespace braraVio.Outlook.Synchronisation.Common.Utilities
{
    /// <summary>
    /// Represents a result of license validation.
    /// </summary>
    public sealed class AddOnLicenceStatus
    {
        internal AddOnLicenceStatus() { }

        /// <summary>
        /// Only this factory sets IsValid.
        /// </summary>
        internal static AddOnLicenceStatus Valid => new AddOnLicenceStatus { IsValid = true };

        internal static AddOnLicenceStatus Invalid => new AddOnLicenceStatus { IsValid = false };

        /// <summary>
        /// NotActivatedForUser, Demo and Expired leave IsValid false, so IsInvalid is true for them
        /// as well. Check the specific flag before the general one.
        /// </summary>
        internal static AddOnLicenceStatus NotActivatedForUser => new AddOnLicenceStatus { IsNotActivatedForUser = true };

        internal static AddOnLicenceStatus Demo => new AddOnLicenceStatus { IsDemo = true };

        internal static AddOnLicenceStatus Expired => new AddOnLicenceStatus { IsExpired = true };

        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        public bool IsValid { get; internal set; }

        /// <summary>
        /// Gets a value indicating whether this instance is invalid.
        /// </summary>
        public bool IsInvalid => !IsValid;

        /// <summary>
        /// Gets a value indicating whether this instance is one of demo versions.
        /// </summary>
        public bool IsDemo { get; internal set; }

        /// <summary>
        /// Gets a value indicating whether this instance is expired.
        /// </summary>
        public bool IsExpired { get; internal set; }

        /// <summary>
        /// Set only through the NotActivatedForUser factory or by internal code.
        /// </summary>
        public bool IsNotActivatedForUser { get; internal set; }

        /// <summary>
        /// Stays null unless internal code stores the failure that led to this result.
        /// </summary>
        public Exception Exception { get; internal set; }
    }
}
