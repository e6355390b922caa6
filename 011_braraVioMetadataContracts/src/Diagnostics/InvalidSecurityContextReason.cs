namespace braraVio.Metadata.Contracts.Diagnostics
{
    /// <summary>
    /// Why a security context was refused.
    /// </summary>
    public enum InvalidSecurityContextReason
    {
        Unknown = 0
    }
}
