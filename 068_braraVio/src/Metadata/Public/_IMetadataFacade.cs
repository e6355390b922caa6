/*
 * Facade that initializes from a configuration string, the app config or a file, logs users in and
 * off, exposes the licensing, metadata and security contexts, and looks up tenants, layout frames
 * and workspaces; IsInitialized and IsLoggedIn report that state to callers.
 */
using System;
using System.Collections.ObjectModel;
using System.Net;
using System.Threading.Tasks;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Licensing.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.Public
{
	public interface _IMetadataFacade : IDisposable
	{
		string CurrentFilepath { get; }
		bool FileIsEncrypted { get; set; }
		bool IsInitialized { get; }
		bool IsLoggedIn { get; }
		ILicensingContext LicensingContext { get; }
		IMetadataContext MetadataContext { get; }
		ISecurityContext SecurityContext { get; }
		ITenant GetTenant(Guid tenantObjectId);
		ITenant GetTenantByName(string tenantName);
		ILicensingContext CreateLicensingContext(string connectionString);
		IMetadataContext CreateMetadataContext(string connectionString);
		/// <summary>
		/// The security context can take a separate authentication connection string, which
		/// defaults to null.
		/// </summary>
		ISecurityContext CreateSecurityContext(string connectionString, string authenticationConnectionString = null);
		ILayoutFrame GetLayoutFrame(Guid frameObjectId);
		ObservableCollection<ILayoutFrame> GetLayoutFrames();
		/// <summary>
		/// Task-returning form of GetLayoutFrames, so callers can await the result.
		/// </summary>
		Task<ObservableCollection<ILayoutFrame>> GetLayoutFramesAsync();
		IWorkspace GetWorkspace(Guid workspaceObjectId);
		void Initialize(string configuration, bool registerWithComponentFactory = true);
		void InitializeFromAppConfig(string connectionString = null, bool registerWithComponentFactory = true);
		void InitializeFromFile(string filepath, bool registerWithComponentFactory = true);
		void Login(NetworkCredential credential, ILoginOptions loginOptions = null);
		void Logoff();
		void SaveConfiguration();
		/// <summary>
		/// Writes the configuration to the given path; encrypt defaults to true, while
		/// FileIsEncrypted is a separate settable property.
		/// </summary>
		void SaveConfiguration(string filepath, bool encrypt = true);
	}
}
