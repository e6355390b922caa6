/*
 * Exposes the service's management operations over a per-session WCF contract and turns most
 * failures into result codes instead of faults. Portal work such as authentication and domain
 * registration is passed to a PortalCommunicator, and live state is read from
 * PortalConnectorService and IConnectorProviderPool; all three are resolved from the static
 * Autofac container on PortalConnectorService. Local database instances are stored through the
 * Entity Framework context ConnectorDataContext. SaveOrgDbInstance calls TestInstance first, then
 * injects properties into the file, and only then writes the catalog row. GetProperties registers
 * the caller's duplex callback with NotifyChangesScheduler, which NotifyPropertyChanged later
 * uses.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Install;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Principal;
using System.ServiceModel;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Autofac;
using Autofac.Features.Indexed;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.ServiceModel;
using braraVio.DataConnect.Data;
using braraVio.DataConnect.Model;
using braraVio.OdbPropertyManager.Model;
using braraVio.PortalConnector.Contracts;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.PortalConnector.Service.Data;
using braraVio.Web.Public;
using PortalDomain = braraVio.DataConnect.Model.PortalDomain;

namespace braraVio.PortalConnector.Service.Model
{
  /// <summary>
  /// Provides methods to interact with the Portal Connector Service. Used by the Management Console.
  /// </summary>
  [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession, IncludeExceptionDetailInFaults = true)]
  [KnownType(typeof (OrgDbInstance))]
  [KnownType(typeof (SaveServiceConnectResult))]
  public class InteractionService : IInteractionService
  {
    /// <summary>
    /// Static, so every per-session instance of the service writes through this one logger.
    /// </summary>
    private static readonly ILog _logger = typeof (InteractionService).Logger();

    /// <summary>
    /// Authenticate a portal account. Internal use only!
    /// </summary>
    /// <param name="kundennummer">Number of the portal account</param>
    /// <param name="token">Authentication token</param>
    /// <returns>Interaction result</returns>
    public IDataConnectResult Authenticate(string kundennummer, string token)
    {
      _logger.Debug("--> Authenticate(kundennummer='{0}')", kundennummer);
      try
      {
        IDataConnectResult __result;
        // A fresh lifetime scope per call means the resolved PortalCommunicator and its scoped
        // dependencies are released when the using ends; the result is captured before that
        // happens.
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope()) 
          __result = __scope.Resolve<PortalCommunicator>().Authenticate(kundennummer, token);
        // If the communicator returns null, this dereference throws and the general handler below
        // maps it to CONNECTOR_UNKNOWN_ERROR.
        _logger.Debug("--> Authenticate(...) returned {0} [{1}]", __result.ResultValue.ToString(), __result.ReasonCode.ToString());
        return __result;
      }
      catch (EndpointNotFoundException __e1)
      {
        // The catch order matters: the two WCF-specific exceptions must come before the general
        // Exception handler, or they would never be reached. An unreachable endpoint is only
        // logged as a warning and reported as CONNECTOR_PORTAL_UNAVAILABLE.
        _logger.Warn(__e1, "FAILED authentication!");
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_PORTAL_UNAVAILABLE};
      }
      catch (CommunicationObjectFaultedException __e2)
      {
        // A faulted channel maps to CONNECTOR_PORTAL_CONNECT here, while Disconnect maps the same
        // exception to CONNECTOR_UNKNOWN_ERROR.
        _logger.Error(__e2, "FAILED authenticating {0}!", kundennummer);
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_PORTAL_CONNECT}; 
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED authenticating {0}!", kundennummer);
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR}; 
      }
    }

    /// <summary>
    /// Disconnects the complete portal / orgPortal Connector service from all registered portals / orgPortal Connector domains.<br /> NOTE: Disconnecting from single domains is not supported.
    /// </summary>
    /// <returns>Operation result</returns>
    public IDataConnectResult Disconnect()
    {
      _logger.Debug("--> Disconnect()...");
      try
      {
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope()) 
        {
          PortalConnectorService __svc = __scope.Resolve<PortalConnectorService>();
          // An empty Guid is taken to mean the service holds no connector id, so
          // Failed/CONNECTOR_NOT_CONNECTED is returned without touching Connector.
          if (__svc.ConnectorId == new Guid())
            return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_NOT_CONNECTED};
          __svc.Connector.Disconnect();
          // The success result is a default-constructed DataConnectResult, so its values come from
          // that type's defaults.
          return new DataConnectResult();
        }
      }
      catch (EndpointNotFoundException __e1)
      {
        _logger.Warn(__e1, "FAILED to disconnect properly!");
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_PORTAL_UNAVAILABLE};
      }
      catch (CommunicationObjectFaultedException __e2)
      {
        _logger.Error(__e2, "FAILED to disconnect properly!");
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED to disconnect properly!");
        // Unlike the other handlers this one rethrows; with IncludeExceptionDetailInFaults set on
        // the class, the client receives a fault that carries the exception details.
        throw;
      }
    }

    /// <summary>
    /// Requests the capabilities offered by the portal / oroPortal Connector service.<br />
    /// This method should never fail!
    /// </summary>
    /// <returns>Instance of IPortalCapabilities containing informations about offered capabilities</returns>
    public IPortalCapabilities GetCapabilities()
    {
      _logger.Debug("--> GetCapabilities()...");
      try
      {
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
        {
          PortalConnectorService __svc = __scope.Resolve<PortalConnectorService>();
          var __pool = __scope.Resolve<IConnectorProviderPool>();

          // ChannelsUsed is written onto the shared service object before copying: it is the sum
          // of active adapters over all registered domains, e.g. domains with 3 and 1 adapters
          // give 4. With no pool the value is 0.
          __svc.PortalCapabilities.ChannelsUsed = __pool != null ? __pool.RegisteredDomains.Sum(dom => dom.ActiveAdapters.Count) : 0;

          // A new PortalCapabilities is filled through CopyFrom and returned in place of the
          // service's own instance.
          var _caps = new PortalCapabilities();
          _caps.CopyFrom(__svc.PortalCapabilities);
          return _caps;
        }
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED getting the portal capabilities from the service instance!");
      }
      // Any failure still yields a default PortalCapabilities, so this method does not throw to
      // the client.
      return new PortalCapabilities();
    }

    /// <summary>Retrieves all configured ODB instances.</summary>
    /// <returns>Connect result</returns>
    public IEnumerable<braraVio.DataConnect.Data.IOrgDbInstance> GetOrgDbInstancesCollection()
    {
      _logger.Debug("--> GetOrgDbInstancesCollection()...");
      // ToList reads every row while the context is still open; the Select afterwards is deferred
      // but runs over that in-memory list, so the caller can enumerate it after the context is
      // disposed. There is no catch here, so database errors reach the client as faults.
      using (var __catalog = new ConnectorDataContext())
        return __catalog.OdbInstances.ToList().Select(s => new OrgDbInstance(s)); 
    }

    /// <summary>
    /// Retrieves all portal / orgPortal Connector domains which are currently registered to the connector service.
    /// </summary>
    /// <returns>Registered domians</returns>
    public IEnumerable<IPortalDomain> GetDomains()
    {
      _logger.Debug("--> GetDomains()...");
      try
      {
        // ToList forces the projection to run before the scope is disposed; on any error an empty
        // array is returned.
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope()) 
          return __scope.Resolve<PortalConnectorService>().Domains.Select((LocalDomain s) => new DataConnect.Model.PortalDomain(s)).ToList();
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED getting the portal capabilities from the service instance!");
        return new PortalDomain[0];
      }
    }

    /// <summary>
    /// Builds a JSON snapshot of the provider pool: connector id, domain names, and for each
    /// registered domain its active adapters keyed as in the pool. Unlike most methods it resolves
    /// from the root container without a lifetime scope. A missing pool or any exception still
    /// yields JSON, with Result set to Failed.
    /// </summary>
    public string GetPoolInfo()
    {
      try
      {
        var __pool = PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>();
        if (__pool == null)
          return new ConnectorPoolInfo { Result = ServiceConnectResult.Failed }.ToJson();

        var __info = new ConnectorPoolInfo
                         {
                           ConnectorId = __pool.ConnectorId,
                           DomainNames = __pool.DomainNames.Select(d => new DomainName {Name = d}).ToList()
                         };

        // One ConnectorPoolItemInfo is built per registered domain, and each active adapter is
        // copied into its ActiveAdapters under the same key it has in the pool.
        foreach (var __pooled in __pool.RegisteredDomains)
        {
          var __domInfo = new ConnectorPoolItemInfo()
                              {
                                Domain = __pooled.Domain,
                                ParentConnectorId = __pool.ConnectorId
                              };
          
          foreach (var __aditem in __pooled.ActiveAdapters)
          {
            var __item = __aditem.Value;
            var __adaInfo = new RemoteDataProviderAdapterInfo()
                              {
                                ConnectedSince = __item.ConnectedSince,
                                CurrentCulture = __item.CurrentCulture,
                                Domain = __pooled.Domain,
                                LastAccess = __item.LastAccess,
                                ProviderVersion = __item.ProviderVersion,
                                UserHostAddress = __item.UserHostAddress,
                                Username = __item.Username,
                                WebSessionId = __item.WebSessionId
                              };
            // ServerVersion is normalized so the JSON always holds four non-negative parts. A null
            // version becomes 0.0.0.0. A Version built from two parts reports Build and Revision
            // as -1, and the four-argument constructor rejects negatives, so clamping turns 2.1
            // into 2.1.0.0.
            var __vers = __aditem.Value.ServerVersion;
            if (__vers == null)
              __vers = new Version(0,0,0,0);
            __vers = new Version(Math.Max(__vers.Major,0),Math.Max(__vers.Minor,0),Math.Max(__vers.Build,0),Math.Max(__vers.Revision,0));
            __adaInfo.ServerVersion = __vers;
            __domInfo.ActiveAdapters.Add(__aditem.Key, __adaInfo);
          }

          __info.RegisteredDomains.Add(__domInfo);
        }

        return __info.ToJson();
      }
      catch(Exception __e)
      {
        _logger.Error(__e, "FAILED reading pool information!");
        // The error path also returns a string, with Failed and CONNECTOR_UNKNOWN_ERROR, so
        // callers always get JSON to parse.
        return new ConnectorPoolInfo { Result = ServiceConnectResult.Failed, ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR }.ToJson();
      }
    }

    /// <summary>
    /// Requests the service properties like 'Company', 'AuthToken', 'Customer ID' and others.<br />
    /// This method should never fail! The names of the properties will be used to filter NotifyPropertyChanged events.
    /// </summary>
    /// <remarks>Requesting the service properties will register a notification callback channel to the client</remarks>
    /// <returns>Service properties important for the 'orgPortal Connector'.</returns>
    public IServiceProperties GetProperties()
    {
      // This call sits outside the try, so a failure to get or register the callback channel
      // reaches the client as a fault instead of an empty ServiceProperties.
      RegisterForNotifications();

      _logger.Debug("--> GetProperties()...");
      try
      {
        // Values are read from the root container's PortalConnectorService without opening a
        // lifetime scope.
        var __ioc = PortalConnectorService.IoCContainer;
        PortalConnectorService __svc = __ioc.Resolve<PortalConnectorService>();
        var __props = new ServiceProperties()
                          {
                            AuthToken = __svc.AuthenticationToken,
                            ConnectedSince = __svc.ConnectedSince,
                            CustomerId = __svc.CustomerId,
                            IsConnectOnStart = __svc.IsAutoConnect,
                            IsPortalConnected = __svc.IsPortalConnected
                          };

        // A missing pool does not stop the properties from being returned; it only marks the
        // result as Failed with CONNECTOR_UNKNOWN_ERROR.
        if (__ioc.Resolve<IConnectorProviderPool>() == null)
        {
          __props.Result = ServiceConnectResult.Failed;
          __props.ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR;
        }

        return __props;
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED retrieving the service properties!");
        return new ServiceProperties();
      }
    }

    #region Notification Methods

    /// <summary>
    /// Check if the service is alive and ready
    /// </summary>
    /// <returns>True if the service is ready to be used.</returns>  
    public bool IsAlive()
    {
      // Returns true unconditionally; a reply at all shows that the service host is answering.
      return true;
    }

    public bool IsPortalAlive()
    {
      return false;
    }

    public bool IsPortalConnected()
    {
      try
      {
        // Any failure while resolving or reading the flag is reported as not connected.
        return PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().IsPortalConnected;
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED requesting 'IsPortalConnected'!");
        return false;
      }
    }

    /// <summary>Send a 'PropertyChanged' event to interested clients.</summary>
    public void NotifyPropertyChanged(string property)
    {
      // Only scheduling is inside the try. The work runs on a thread-pool task, and exceptions
      // thrown inside that task are stored on the task, not caught or logged here. The method
      // returns before the notification is sent.
      try
      {
        // schedule the request.
        Task.Factory.StartNew(() => PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged(property));
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED send PropertyChanged notification!");
      }
    }

    #endregion

    #region Domains

    /// <summary>
    /// Registers a new domain to the connector service. Identical to 'RegisterMandator' on previous versions of 'orgPortal Connector'.
    /// </summary>
    /// <param name="domain">Portal domain to be registered</param>
    /// <returns>Success or error message wrapped in IDataConnectResult.</returns>
    public IDataConnectResult RegisterDomain(string domain)
    {
      _logger.Debug("--> RegisterDomain(domain='{0}')...", domain);
      // The communicator is resolved from the root container and disposed by the using. There is
      // no catch, so failures reach the client as faults.
      using (var __comm = PortalConnectorService.IoCContainer.Resolve<PortalCommunicator>()) 
        return __comm.RegisterDomain(domain);
    }

    /// <summary>
    /// Make the calling service a remote service and register the calling service instance to receive callback requests.
    /// </summary>
    public void RegisterForNotifications()
    {
      // OperationContext.Current is only set while a WCF operation is running, so this must be
      // called from within a service call on the duplex contract. The channel is handed to
      // NotifyChangesScheduler, which NotifyPropertyChanged later uses to reach this client.
      var __callback = OperationContext.Current.GetCallbackChannel<IInteractionServiceCallback>();
      PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().RegisterForNotifications(__callback);
    }

    /// <summary>
    /// UnRegisters a domain.
    /// </summary>
    /// <param name="domain">Domain to be unregistered</param>
    /// <returns>Success or error message wrapped in IDataConnectResult.</returns>
    public IDataConnectResult UnregisterDomain(string domain)
    {
      _logger.Debug("--> UnregisterDomain(domain='{0}')...", domain);
      try
      {
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope()) 
        {
          PortalConnectorService __svc = __scope.Resolve<PortalConnectorService>();
          // Unlike Disconnect, a missing connector id is reported here as NoService instead of
          // Failed.
          if (__svc.ConnectorId == new Guid())
            return new DataConnectResult{ResultValue = ServiceConnectResult.NoService, ReasonCode = ServiceConnectErrorCode.CONNECTOR_NOT_CONNECTED};

          // The portal is asked first; the local pool entry is removed only after it reports
          // Success, so a refused or failed unregistration leaves the pool untouched.
          // ContainsDomain avoids calling Remove for a domain the pool never held.
          IDataConnectResult __r = __svc.Connector.UnregisterDomain(__svc.ConnectorId, domain);
          if (__r.ResultValue == ServiceConnectResult.Success)
          {
            var __pool = __scope.Resolve<IConnectorProviderPool>();
            if (__pool.ContainsDomain(domain))
              __pool.Remove(domain);
          }
          // The portal's reason and result are passed through unchanged, with the local connector
          // id added.
          return new DataConnectResult{ConnectorId = __svc.ConnectorId, ReasonCode = __r.ReasonCode, ResultValue = __r.ResultValue};
        }
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED un-registering domain {0}!", domain);
        return new DataConnectResult{ResultValue = ServiceConnectResult.Failed, ReasonCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
      }
    }

    #endregion

    #region OrgDb instances

    /// <summary>Removes the Os4 database instance from the configuration</summary>
    /// <returns>Success or error message wrapped in ErrorCode.</returns>
    public ServiceConnectErrorCode RemoveOrgDbInstance(braraVio.DataConnect.Data.IOrgDbInstance instance)
    {
      // A null instance throws here, before the try, so it reaches the client as a fault rather
      // than an error code.
      _logger.Debug("--> RemoveOrgDbInstance(domain='{0}')...", instance.Name);
      try
      {
        using (var __catalog = new ConnectorDataContext())
        {
          // Only UniqueId is used to find the row; the argument's other fields are ignored.
          LocalOrgDbInstance __inst = __catalog.OdbInstances.FirstOrDefault(x => x.UniqueId == instance.UniqueId);
          if (__inst == null)
            return ServiceConnectErrorCode.CONNECTOR_ODB_UNKNOWN;
          __catalog.OdbInstances.Remove(__inst);
          // SaveChanges returns the number of entries written, so exactly 1 means SUCCESS and any
          // other count is reported as CONNECTOR_UNKNOWN_ERROR.
          return __catalog.SaveChanges() != 1 ? ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR : ServiceConnectErrorCode.SUCCESS;
        }
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED removing instance {0}!", instance.Name);
        return ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR;
      }
    }

    /// <summary>
    /// Creates or updates a local OrgDb instance. If the parameter 'instance.UniqueId' is not 0 than an existing instance with the same UniqueId will be updated.
    /// </summary>
    /// <param name="instance">Parameters describing the OrgDb instance</param>
    /// <param name="username">Username to access the OrgDb instance</param>
    /// <param name="password">Password to access the OrgDb instance</param>
    /// <returns>Connect result</returns>
    public SaveServiceConnectResult SaveOrgDbInstance(braraVio.DataConnect.Data.IOrgDbInstance instance, string username, string password)
    {
      _logger.Debug("--> SaveOrgDbInstance(id='{0}', name={1})...", instance.UniqueId, instance.Name);

      try
      {
        // Validation runs before anything is changed; any non-SUCCESS code from TestInstance is
        // returned as-is and nothing is written to the file or the catalog.
        SaveServiceConnectResult __r = TestInstance(instance, username, password);
        if (__r.ErrorCode != ServiceConnectErrorCode.SUCCESS)
        {
          _logger.Warn("TestInstance FAILED for {0}!", instance.Name);
          return __r;
        }

        _logger.Debug("Writing to database...");

        var __constr = "";

        using (var __catalog = new ConnectorDataContext())
        {
          // The injector holds the database file path and the supplied credentials; the using
          // disposes it on every exit, including the early returns in the catch blocks below.
          using (var __odb = new OrgDbPropertyInjector {Filename = instance.OdbPath, Password = password, Username = username})
          {
            try
            {

              // reading OdbProperties.xml from the application path
              var __odbPrpPath = Assembly.GetAssembly(typeof(PortalConnectorService)).Location;
              // The property definitions are read from OdbProperties.xml in the directory of the
              // service assembly, not from the current working directory.
              __odbPrpPath = Path.GetDirectoryName(__odbPrpPath);
              __odbPrpPath = Path.Combine(__odbPrpPath, "OdbProperties.xml");

              var __rdr = new OrgDbPropertyReader();
              __rdr.ParseFromFile(__odbPrpPath);

              // The injector must be opened before GetConnectionString and Execute are called on
              // it.
              __odb.Open();

              var __uname = Environment.UserName;

              _logger.Debug("Current user name: {0}", __uname);
              _logger.Debug("Windows Identity: {0}", WindowsIdentity.GetCurrent().Name);

              __constr = __odb.GetConnectionString();

              // Removes the first connection-string part that contains "provider"
              // (case-insensitive), because SqlConnection rejects that keyword, and then rejoins
              // every part with a trailing semicolon. For example, "Provider=P;Data
              // Source=S;Initial Catalog=C" becomes "Data Source=S;Initial Catalog=C;".
              var _constrParts = new List<string>(__constr.Split(new[] {';'}, StringSplitOptions.RemoveEmptyEntries));
              var __provider = _constrParts.FirstOrDefault(p => p.ToLowerInvariant().Contains("provider"));
              if (__provider != null)
                _constrParts.Remove(__provider);
              __constr = "";
              __constr = _constrParts.Aggregate(__constr, (current, part) => current + (part + ";"));


              _logger.Debug("Using the instance's connection string");

              // The permission script runs only when the process user name matches this fixed
              // account name, compared case-insensitively, and that account is local according to
              // IsLocalAccount.
              if (__uname.Equals("orgPortalService", StringComparison.InvariantCultureIgnoreCase) && IsLocalAccount())
              {
                _logger.Debug("orgPortalService user detected - adding database access permission");
                var __script = GetServiceUserScript();

                // With neither a script file nor an embedded script, the thrown
                // InvalidOperationException falls into the general catch below and becomes
                // CONNECTOR_UNKNOWN_ERROR.
                if (string.IsNullOrEmpty(__script))
                  throw new InvalidOperationException();

                _logger.Debug("Splitting the user script...");
                // Multiline lets ^ and $ match at every line break, so a separator line is found
                // anywhere in the script, not only at its start or end.
                var reGo = new Regex(@"^\s*[gG][oO]\s*$", RegexOptions.Multiline);
                // Splits the script on every line holding only "go" in any letter case, trims each
                // piece and drops empty pieces, so each batch is sent as its own SqlCommand.
                var __commands = reGo.Split(__script).Select(s => s.Trim()).Where(p => !string.IsNullOrEmpty(p)).ToArray();

                // The batches run over the cleaned connection string from the injector. Each batch
                // runs in order on one open connection; if one fails, earlier batches stay applied
                // and the SqlException handler below decides the code.
                using (var __conn = new SqlConnection(__constr))
                {
                  __conn.Open();
                  foreach (var __cmd in __commands)
                  {
                    _logger.Debug("Executing:{0}{1}", Environment.NewLine, __cmd);
                    new SqlCommand(__cmd, __conn).ExecuteNonQuery();
                  }
                  __conn.Close();
                }
              }

              // The injected properties are applied only after the optional permission script has
              // succeeded.
              __odb.Execute(__rdr);
            }
            catch (COMException __ex)
            {
              // The COM error code is cast to uint so it can be compared with a hexadecimal
              // constant; this one value maps to CONNECTOR_ODB_PASSWORD_INVALID and every other
              // COM error maps to CONNECTOR_UNKNOWN_ERROR.
              var __euint = (uint) __ex.ErrorCode;
              if (__euint == 0x80041012)
                return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_PASSWORD_INVALID};
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
            }
            catch (SqlException __ex)
            {
              _logger.Error(__ex, "FAILED executing the SQL command!");
              // One specific HResult maps to CONNECTOR_ODB_UNKNOWN; every other SqlException is
              // reported as CONNECTOR_ODB_FILE_ACCESS_DENIED.
              if (__ex.HResult == -2146232060)
                return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_UNKNOWN};
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_FILE_ACCESS_DENIED};
            }
            catch (FileNotFoundException)
            {
              _logger.Error(String.Format("FAILED! File {0} not found!", instance.OdbPath));
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_MISSING};
            }
            catch (AccessViolationException __ex)
            {
              _logger.Error(__ex, "FAILED updating internal properties!");
              // An access violation raised during injection is reported as
              // CONNECTOR_NOT_CONNECTED.
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_NOT_CONNECTED};
            }
            catch (Exception __ex)
            {
              _logger.Error(__ex, "FAILED updating internal properties!");
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
            }
          }

          // The catalog is written only after injection succeeded, so a failed injection leaves
          // the catalog unchanged. For a new row, the key assigned on save is copied back into the
          // caller's instance, so the returned OrgDbInstance carries it.
          if ( instance.UniqueId == 0 ) // new instance being added...
          {
            var __inst = new LocalOrgDbInstance(instance);
            __catalog.OdbInstances.Add(__inst);
            __catalog.SaveChanges();
            instance.UniqueId = __inst.UniqueId;
          }
          else // existing instance update...
          {
            // An update copies only IsDisabled, Name, OdbPath and ServerVersion; the row's other
            // columns keep their stored values.
            var __inst = __catalog.OdbInstances.FirstOrDefault(x => x.UniqueId == instance.UniqueId);
            if (__inst == null)
            {
              _logger.Warn("FAILED finding entry {0} with id {1}", instance.Name, instance.UniqueId);
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
            }
            __inst.IsDisabled = instance.IsDisabled;
            __inst.Name = instance.Name;
            __inst.OdbPath = instance.OdbPath;
            __inst.ServerVersion = instance.ServerVersion;

            __catalog.SaveChanges();
          }

          return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.SUCCESS, Instance = new OrgDbInstance(instance)};
        }
      }
      catch (DbUpdateException __ex)
      {
        // The SqlException sits two levels deep inside the DbUpdateException. SQL error 2601 is
        // reported as CONNECTOR_ODB_DUPLICATE_NAME, which also covers renaming an existing
        // instance onto a taken name, since TestInstance checks names only for new instances.
        if (__ex.InnerException != null && __ex.InnerException.InnerException != null && __ex.InnerException.InnerException is SqlException)
        {
          int __sqlErr = ((SqlException) __ex.InnerException.InnerException).Number;
          switch (__sqlErr)
          {
            case 2601:
              return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_DUPLICATE_NAME };
            default:
              _logger.Error(__ex, "FAILED saving OrgDb instance (id={0}, name={1}) with SQL error {2}!", instance.UniqueId, instance.Name, __sqlErr);
              return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
          }
        }
        _logger.Error(__ex, "FAILED saving OrgDb instance (id={0}, name={1}) for unknown SQL reason!", instance.UniqueId, instance.Name);
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
      catch (Exception __ex)
      {
        _logger.Error(__ex, String.Format("FAILED saving OrgDb instance {0}!", instance.Name));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
    }

    /// <summary>
    /// Test an OrgDb instance for availablility and accessibility.
    /// </summary>
    /// <param name="instance">Parameters describing the OrgDb instance</param>
    /// <param name="username">Username to access the OrgDb instance</param>
    /// <param name="password">Password to access the OrgDb instance</param>
    /// <returns>Connect result</returns>
    public SaveServiceConnectResult TestInstance(braraVio.DataConnect.Data.IOrgDbInstance instance, string username, string password)
    {
      // The checks run in a fixed order, and the first failure returns: file exists, file opens
      // for read/write, file header matches, and, for new instances only, the name is unused.
      _logger.Debug(string.Format("--> TestInstance(domain='{0}'|username='{1}')...", instance.Name, username));

      if (!File.Exists(instance.OdbPath))
      {
        _logger.Warn(String.Format("File not found: {0}",instance.OdbPath));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_FILE_NOT_FOUND };
      }

      try
      {
        // File.Open with this overload uses FileShare.None, so the open fails while any other
        // process holds the file; the stream is only opened and closed to prove exclusive
        // read/write access.
        using (FileStream _stream = File.Open(instance.OdbPath, FileMode.Open, FileAccess.ReadWrite))
        {
          _stream.Close();
        }
      }
      catch (IOException ex)
      {
        // One specific HResult is reported as CONNECTOR_ODB_FILE_IN_USE; any other IOException
        // becomes CONNECTOR_UNKNOWN_ERROR.
        if (ex.HResult == -2147024864)
          return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_FILE_IN_USE };

        _logger.Warn(String.Format("Cannot open the file {0}!",  instance.OdbPath));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
      catch (UnauthorizedAccessException)
      {
        // UnauthorizedAccessException does not derive from IOException, so it reaches this handler
        // even though the IOException handler comes first.
        _logger.Warn("Invalid file access");
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_FILE_ACCESS_DENIED };
      }
      catch (Exception __ex)
      {
        _logger.Warn(__ex, string.Format("FAILED opening ODB file '{0}' as stream for unknown reason!", instance.OdbPath));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }

      // Passing the access check is not enough; the file's header must also match, see IsOdbFile.
      if (!IsOdbFile(instance.OdbPath))
      {
        _logger.Warn(String.Format("File is NOT an ODB file: {0}",instance.OdbPath));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_UNKNOWN };
      }

      // Check name for new instances only!
      if (instance.UniqueId == 0)
      {
        // The name check is an exact match translated to SQL, so whether case matters depends on
        // the database collation.
        using (var __catalog = new ConnectorDataContext())
          if (__catalog.OdbInstances.FirstOrDefault(p => p.Name == instance.Name) != null)
            return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_DUPLICATE_NAME };
      }

      return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.SUCCESS };
    }

    /// <summary>
    /// Locks / unlocks an existing OrgDb instance which means blocks or enables access to the OrgDb instance. If the parameter 'isLocked' is false than an existing instance with the same UniqueId will be updated.
    /// </summary>
    /// <param name="uniqueId">Unique ID of the OrgDb instance to lock or unlock</param>
    /// <param name="isLocked">Lock or unlock current OrgDb instance</param>
    /// <returns>Connect result</returns>
    public SaveServiceConnectResult LockOrgDbInstance(int uniqueId, bool isLocked)
    {
      _logger.Debug("--> LockOrgDbInstance(id='{0}')...", uniqueId);

      try
      {
        using (var __catalog = new ConnectorDataContext())
        {
          // The instance is looked up by UniqueId only; an unknown id returns
          // CONNECTOR_ODB_UNKNOWN without changing anything.
          LocalOrgDbInstance entry = __catalog.OdbInstances.FirstOrDefault(x => x.UniqueId == uniqueId);
          if (entry == null)
            return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_UNKNOWN };

          // The flag is saved before any adapters are touched, so the new state persists even if
          // shutting adapters down fails later.
          entry.IsDisabled = isLocked;
          __catalog.SaveChanges();

          // Unlocking only clears the flag; connections are not re-established here.
          if (!isLocked)
            return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.SUCCESS, Instance = null };

          // Locking also shuts down every active adapter, in any domain, whose DataSourceName
          // equals the instance name. Adapters are gathered into a separate list first, so the
          // shutdown loop does not iterate the pool's own collections while ShutDown runs. A null
          // pool throws and the call is reported as CONNECTOR_UNKNOWN_ERROR, after the flag is
          // already saved.
          using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
          {
            var __pool = __scope.Resolve<IConnectorProviderPool>();
            
            var _connected = new List<RemoteDataProviderAdapter>();
            foreach(var _poolItem in __pool.RegisteredDomains)
              _connected.AddRange(_poolItem.ActiveAdapters.Values.Where(adapter => adapter.DataSourceName == entry.Name));

            foreach(var _adapter in _connected)
              _adapter.ShutDown();
          }
        }

        return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.SUCCESS, Instance = null};
      }
      catch (DbUpdateException __ex)
      {
        if (__ex.InnerException != null && __ex.InnerException.InnerException != null && __ex.InnerException.InnerException is SqlException)
        {
          var __sqlErr = ((SqlException) __ex.InnerException.InnerException).Number;
          switch (__sqlErr)
          {
            case 2601:
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_ODB_DUPLICATE_NAME};
            default:
              _logger.Error(__ex, "FAILED saving OrgDb instance (id={0}) with SQL error {1}!", uniqueId, __sqlErr);
              return new SaveServiceConnectResult {ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR};
          }
        }
        _logger.Error(__ex, "FAILED saving OrgDb instance (id={0}) for unknown SQL reason!", uniqueId);
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
      catch (Exception __ex)
      {
        _logger.Error(__ex, String.Format("FAILED saving OrgDb instance {0}!", uniqueId));
        return new SaveServiceConnectResult { ErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
    }

    #endregion

    #region OrgDb installation support

    /// <summary>
    /// Reads a script to add the configured service account to the newly created Cloud Service database
    /// </summary>
    /// <returns>Script as string</returns>
    internal string GetServiceUserScript()
    {
      _logger.Debug("GetServiceUserScript()");
      try
      {
        // A script file next to the assembly takes precedence; the embedded resource is used only
        // when the file is missing or empty. If both are empty, "" is returned and
        // SaveOrgDbInstance throws on it.
        var __script = GetServiceUserScriptFromFile();
        return string.IsNullOrEmpty(__script) ? GetServiceUserScriptFromManifest() : __script;
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED loading the sql script to create the service user!");
        throw;
      }
    }

    /// <summary>
    /// Reads a script from the service assembly to add the configured service account to the newly created Cloud Service database
    /// </summary>
    /// <returns>Script as string</returns>
    internal string GetServiceUserScriptFromManifest()
    {
      var __script = "";
      Assembly __assembly = Assembly.GetAssembly(typeof (InteractionService));
      // Checking the resource name first lets a missing resource return "" instead of a null
      // stream.
      if (!__assembly.GetManifestResourceNames().Contains("braraVio.PortalConnector.Service.Installer.CreateServiceUserInCRM.sql"))
        return __script;

      using (Stream __stream = __assembly.GetManifestResourceStream("braraVio.PortalConnector.Service.Installer.CreateServiceUserInCRM.sql"))
      {
        if (__stream == null) 
          return __script;
        using (var __reader = new StreamReader(__stream))
        {
          __script = __reader.ReadToEnd();
        }
      }
      return __script;
    }

    /// <summary>
    /// Reads a script from the service root folder to add the configured service account to the newly created Cloud Service database
    /// </summary>
    /// <returns>Script as string</returns>
    internal string GetServiceUserScriptFromFile()
    {
      // CodeBase is a file URI whose AbsolutePath is escaped, so UnescapeDataString restores
      // characters such as "%20" to spaces before the path is used. The script is looked for in
      // the Script subfolder beside the assembly, and a missing file yields "".
      var __codeBase = Assembly.GetAssembly(typeof (InteractionService)).CodeBase;
      var __uri = new Uri(__codeBase);
      var __path = Uri.UnescapeDataString(__uri.AbsolutePath);
      // GetDirectoryName returns null for a root path, in which case the current directory is
      // used.
      __path = (Path.GetDirectoryName(__path) ?? ".\\");
      __path = Path.Combine(__path, @"Script\CreateServiceUserInCRM.sql");

      _logger.Debug(String.Format("Searching script in: {0}",__path));

      if (!File.Exists(__path))
        return "";

      string __script;
      using (var __sr = File.OpenText(__path))
      {
        __script = __sr.ReadToEnd();
      }
      return __script;
    }

    private static bool IsLocalAccount()
    {
      // The identity name is split at the backslash. A name without a domain part, a "." prefix,
      // or a prefix equal to the machine name (case-insensitive) counts as local; on machine PC1,
      // "PC1\svc" is local but "CORP\svc" is not.
      string[] __parts = WindowsIdentity.GetCurrent().Name.Split(new[] {'\\'});
      return __parts.Length == 1 || __parts[0].Equals(".") || __parts[0].Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase);
    }

    private static bool IsOdbFile(string path)
    {
      _logger.Debug(string.Format("Test {0} if it is an ODB file", path));

      try
      {
        if (!File.Exists(path))
        {
          _logger.Warn(string.Format("File not found: {0}", path));
          return false;
        }

        // The header is read with shared read access, so this check succeeds even while other
        // readers have the file open.
        using (FileStream __stream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.Read))
        {
          // The check reads 4 bytes at offset 0x38 (56), so a file needs at least 56 + 4 = 60
          // bytes.
          if (__stream.Length < 60)
          {
            _logger.Warn(string.Format("File is too short: {0} Bytes", __stream.Length));
            return false;
          }

          var __buffer = new byte[4];
          __stream.Position = 0x38L;
          __stream.Read(__buffer, 0, 4);

          // BitConverter reads the bytes in the platform's byte order, and the result is compared
          // with a fixed constant; any exception along the way counts as not a match.
          int __magicToken = BitConverter.ToInt32(__buffer, 0);
          _logger.Debug(string.Format("Magic token = {0}", __magicToken));
          return __magicToken == -814658314;
        }
      }
      catch (Exception __e)
      {
        _logger.Error(__e, string.Format("FAILED testing file {0}", path));
        return false;
      }
    }

    /// <summary>
    /// Set the service properties (Portal Connector)
    /// </summary>
    /// <param name="properties">Properties to be set; only the active ones are applied</param>
    /// <returns>Success or error message wrapped in connect result.</returns>
    public ServiceConnectErrorCode SetProperties(IServiceProperties properties)
    {
      _logger.Debug("--> SetProperties()...");

      try
      {
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
        {
          PortalConnectorService __svc = __scope.Resolve<PortalConnectorService>();
          // Only properties flagged in ActiveProperties are applied. Empty AuthToken and
          // CustomerId values are skipped even when flagged, while IsConnectOnStart is applied
          // whenever it is flagged, including false.
          ServiceProperty __flags = properties.ActiveProperties;
          var __props = "";

          // Change events are held back while properties are set; ResumePropertyChanged then gets
          // a comma list of the names that changed, each followed by a comma, e.g.
          // "AuthenticationToken,IsConnectOnStart,". A null argument throws at the flags read and
          // returns CONNECTOR_UNKNOWN_ERROR.
          __svc.SuspendPropertyChanged();
          if (((__flags & ServiceProperty.AuthenticationToken) == ServiceProperty.AuthenticationToken) && !string.IsNullOrEmpty(properties.AuthToken))
          {
            __svc.AuthenticationToken = properties.AuthToken;
            __props += "AuthenticationToken,";
          }

          if (((__flags & ServiceProperty.CustomerId) == ServiceProperty.CustomerId) && !string.IsNullOrEmpty(properties.CustomerId))
          {
            __svc.CustomerId = properties.CustomerId;
            __props += "CustomerId,";

          }

          if ((__flags & ServiceProperty.IsConnectOnStart) == ServiceProperty.IsConnectOnStart)
          {
            __svc.IsAutoConnect = properties.IsConnectOnStart;
            __props += "IsConnectOnStart,";
          }

          __svc.ResumePropertyChanged(__props);

          return ServiceConnectErrorCode.SUCCESS;
        }
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED retrieving the service properties!");
        return ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR;
      }
    }

    /// <summary>
    /// Works like Authenticate but calls the communicator's TestAuthenticate and wraps the outcome
    /// in an InteractionResult. Only the general handler exists here, so endpoint and channel
    /// failures are all reported as CONNECTOR_UNKNOWN_ERROR.
    /// </summary>
    public IInteractionResult TestAuthenticate(string kundennummer, string token)
    {
      _logger.Debug("--> GetOrgDbInstancesCollection()...");
      try
      {
        IDataConnectResult __result;
        using (ILifetimeScope __scope = PortalConnectorService.IoCContainer.BeginLifetimeScope()) 
          __result = __scope.Resolve<PortalCommunicator>().TestAuthenticate(kundennummer, token);
        _logger.Debug("--> TestAuthenticate(...) returned {0} [{1}]", __result.ResultValue.ToString(), __result.ReasonCode.ToString());
        return new InteractionResult { ConnectResult = __result.ResultValue, ConnectErrorCode = __result.ReasonCode };
      }
      catch (Exception __e)
      {
        _logger.Error(__e, "FAILED test of authenticating {0}!", kundennummer);
        return new InteractionResult { ConnectResult = ServiceConnectResult.Failed, ConnectErrorCode = ServiceConnectErrorCode.CONNECTOR_UNKNOWN_ERROR };
      }
    }    
    #endregion
  }
}
