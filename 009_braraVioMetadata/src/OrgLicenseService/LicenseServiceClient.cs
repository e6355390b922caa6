namespace braraVio.Metadata.OrgLicenseService
{
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.Threading.Tasks;

    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [DebuggerStepThrough]
    internal class LicenseServiceClient : ClientBase<ILicenseService>, ILicenseService
    {
        #region Constructors and Destructors

        public LicenseServiceClient()
        {
        }

        public LicenseServiceClient(string endpointConfigurationName)
            : base(endpointConfigurationName)
        {
        }

        public LicenseServiceClient(string endpointConfigurationName, string remoteAddress)
            : base(endpointConfigurationName, remoteAddress)
        {
        }

        public LicenseServiceClient(string endpointConfigurationName, EndpointAddress remoteAddress)
            : base(endpointConfigurationName, remoteAddress)
        {
        }

        public LicenseServiceClient(Binding binding, EndpointAddress remoteAddress)
            : base(binding, remoteAddress)
        {
        }

        #endregion

        #region Public Methods and Operators

        public object GetLicense(string customerId, string password, System.Guid licenseKey)
        {
            return this.Channel.GetLicense(customerId, password, licenseKey);
        }

        public Task<object> GetLicenseAsync(string customerId, string password, System.Guid licenseKey)
        {
            return this.Channel.GetLicenseAsync(customerId, password, licenseKey);
        }

        public object GetLicenses(string customerId, string password)
        {
            return this.Channel.GetLicenses(customerId, password);
        }

        public Task<object> GetLicensesAsync(string customerId, string password)
        {
            return this.Channel.GetLicensesAsync(customerId, password);
        }

        #endregion
    }
}
