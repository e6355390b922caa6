/*
 * Bit flags that mark which service settings are active and can be combined with |.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System;
    using System.Runtime.Serialization;

    [Flags]
    [DataContract]
    public enum ServiceProperty
    {
        [EnumMember]
        AuthToken = 0x0001,
        [EnumMember]
        CustomerId = 0x0002,
        [EnumMember]
        IsConnectOnStart = 0x0004,
        /// <summary>
        /// Alias with the same value, 1, as AuthToken; it carries no EnumMember attribute.
        /// </summary>
        AuthenticationToken = AuthToken
    }
}
