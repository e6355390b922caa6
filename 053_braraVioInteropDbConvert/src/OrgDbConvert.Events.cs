namespace braraVio.Interop.DbConvert {
  /// <summary>
  /// The .NET side of the converter's Status event interface, implemented by its event provider.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface _IOrgDbConvertEvents_Event {
    event _IOrgDbConvertEvents_StatusEventHandler Status;
  }
}

namespace braraVio.Interop.DbConvert {
  internal sealed partial class _IOrgDbConvertEvents_EventProvider {
    /// <summary>
    /// Detaches the sinks still advised and releases the connection point (Dispose runs it through
    /// object.Finalize, which dispatches here).
    /// </summary>
    ~_IOrgDbConvertEvents_EventProvider() {
      lock (this) {
        if (this.m_ConnectionPoint == null) {
          return;
        }
        try {
          foreach (_IOrgDbConvertEvents_SinkHelper h in this.m_aEventSinkHelpers) {
            this.m_ConnectionPoint.Unadvise(h.m_dwCookie);
          }
          System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
        }
        catch (System.Exception) {
        }
        this.m_ConnectionPoint = null;
        this.m_aEventSinkHelpers = null;
      }
    }
  }
}
