using System;
using System.ServiceModel;
using braraVio.Web.UserAgentService;

namespace braraVio.Web.Data {
 
  /// <summary>
  /// Gerencia a conexão com o WCF de Administração
  /// </summary>
  public class UserAgentServiceContext : IDisposable {     

    private Boolean _isDisposed = false;
    private UserAgentServiceClient _uasClient = null;
 
    /// <summary>
    /// Abre o canal de comunicação com o serviço WCF de Administração
    /// </summary>
    public IUserAgentService Open(Uri address) {
      // With no security mode, messages go over plain HTTP unprotected, so the address must use
      // the http scheme.
      BasicHttpBinding binding = new BasicHttpBinding(BasicHttpSecurityMode.None);
      // Each call replaces the held client, so Dispose only closes the one from the latest Open.
      _uasClient = new UserAgentServiceClient(binding, new EndpointAddress(address));
      return _uasClient;
    }
 
    /// <summary>
    /// Libera os recursos alocados pela classe
    /// </summary>
    public void Dispose() {
      Dispose(true);
      // This object will be cleaned up by the Dispose method.
      // Therefore, you should call GC.SupressFinalize to
      // take this object off the finalization queue
      // and prevent finalization code for this object
      // from executing a second time.
      GC.SuppressFinalize(this);
    }
 
    protected virtual void Dispose(Boolean disposing) {
      // Check to see if Dispose has already been called. 
      if (!_isDisposed) {
        // If disposing equals true, dispose all managed 
        // and unmanaged resources.
        if (disposing) {            
          // Dispose managed resources.
          if (_uasClient!=null) {
            if (_uasClient.State == CommunicationState.Faulted) {
                _uasClient.Abort();
                _uasClient = null;
            } else if (_uasClient.State != CommunicationState.Closing || _uasClient.State == CommunicationState.Closed) {
                _uasClient.Close(); 
                // Cleared so a later Dispose call does not touch this client again.
                _uasClient = null;          
            }
          }
        }
      }
 
      // Set even when disposing is false, so any later call does nothing.
      _isDisposed = true;      
    }        
  }
 
} 
