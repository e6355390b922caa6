/*
 * Declares the failure codes that pass between the portal, the connector service and its GUI as a
 * data contract. The values 0 to 22 each carry [EnumMember], so these 23 names make up the
 * contract. The alias lines below reuse those integers under other spellings and carry no
 * [EnumMember], so they add no new values. A 0 means SUCCESS, and any other value names the reason
 * for the failure.
 */
using System.Runtime.Serialization;

namespace braraVio.Web.Public
{
    /// <summary>
    /// Why a connect, sign-in or instance operation between the portal, the connector service and
    /// its GUI failed. The callers spell the codes in several styles: one alias line each.
    /// </summary>
    [DataContract]
    public enum ServiceConnectErrorCode
    {
        /// <summary>
        /// These numbers are what the two sides exchange, so an existing value must keep its
        /// number.
        /// </summary>
        [EnumMember] SUCCESS = 0,
        [EnumMember] CONNECTOR_UNKNOWN_ERROR = 1,
        [EnumMember] CONNECTOR_NOT_CONNECTED = 2,
        [EnumMember] CONNECTOR_PORTAL_UNAVAILABLE = 3,
        [EnumMember] CONNECTOR_PORTAL_CONNECT = 4,
        [EnumMember] PortalBusy = 5,
        [EnumMember] ConnectionLost = 6,
        [EnumMember] SecurityConfigurationFailed = 7,
        [EnumMember] Timeout = 8,
        [EnumMember] RegisterDomainFailed = 9,
        [EnumMember] UnknownDomain = 10,
        [EnumMember] NotAuthenticated = 11,
        [EnumMember] API_KEY_NOT_FOUND = 12,
        [EnumMember] CONNECTOR_ODB_UNKNOWN = 13,
        [EnumMember] CONNECTOR_ODB_MISSING = 14,
        [EnumMember] CONNECTOR_ODB_FILE_NOT_FOUND = 15,
        [EnumMember] CONNECTOR_ODB_FILE_ACCESS_DENIED = 16,
        [EnumMember] CONNECTOR_ODB_FILE_IN_USE = 17,
        [EnumMember] CONNECTOR_ODB_PASSWORD_INVALID = 18,
        [EnumMember] CONNECTOR_ODB_DUPLICATE_NAME = 19,
        [EnumMember] InactiveODB = 20,
        [EnumMember] OrgPropertiesFileNotFound = 21,
        [EnumMember] OdbConnectionStringFault = 22,

        /// <summary>
        /// Each alias is the same integer as its target, so PortalDown ==
        /// CONNECTOR_PORTAL_UNAVAILABLE == 3 and a switch cannot have case labels for both.
        /// Enum.ToString on a value shared by several names may return any of them.
        /// </summary>
        OK = SUCCESS,
        UnspecifiedError = CONNECTOR_UNKNOWN_ERROR,
        INTERNAL_ERROR = CONNECTOR_UNKNOWN_ERROR,
        PortalDown = CONNECTOR_PORTAL_UNAVAILABLE,
        TDA_NET_ERROR = CONNECTOR_PORTAL_UNAVAILABLE,
        AuthTimeout = Timeout,
        eDataSourceNotFound = CONNECTOR_ODB_UNKNOWN,
        DatabaseNotFound = CONNECTOR_ODB_UNKNOWN,
        OdbFileNotFound = CONNECTOR_ODB_FILE_NOT_FOUND,
        DatabaseForbidden = CONNECTOR_ODB_FILE_ACCESS_DENIED,
        DatabaseInUse = CONNECTOR_ODB_FILE_IN_USE,
        ePasswordInvalid = CONNECTOR_ODB_PASSWORD_INVALID,
        AuthenticationFailure = CONNECTOR_ODB_PASSWORD_INVALID,
        DuplicateName = CONNECTOR_ODB_DUPLICATE_NAME,
        ODB_EXISTS = CONNECTOR_ODB_DUPLICATE_NAME
    }
}
