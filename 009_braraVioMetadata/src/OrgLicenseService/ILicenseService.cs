/*
 * Declares the WCF contract of the licence service. It has two operations, and callers can use
 * each one either blocking or task-based; every form returns its result as a plain object.
 */
using System.ServiceModel;
using System.Threading.Tasks;

namespace braraVio.Metadata.OrgLicenseService
{
    /// <summary>
    /// The contract of the licence web service that <see cref="LicenseServiceClient"/> calls.
    /// </summary>
    [ServiceContract]
    internal interface ILicenseService
    {
        [OperationContract]
        object GetLicense(string customerId, string password, System.Guid licenseKey);

        /// <summary>
        /// The async variant carries the same operation name as its blocking twin, so both map to
        /// one operation on the wire.
        /// </summary>
        [OperationContract(Name = "GetLicense")]
        Task<object> GetLicenseAsync(string customerId, string password, System.Guid licenseKey);

        [OperationContract]
        object GetLicenses(string customerId, string password);

        [OperationContract(Name = "GetLicenses")]
        Task<object> GetLicensesAsync(string customerId, string password);
    }
}
