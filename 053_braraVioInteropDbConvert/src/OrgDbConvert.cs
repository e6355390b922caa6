/*
 * Connects .NET event handlers to a COM object's connection point for progress callbacks, and
 * declares the COM interfaces involved. The provider holds the container weakly and looks up the
 * connection point on the first add. Each handler gets its own sink helper, advised separately,
 * and the helper keeps the cookie. When the COM side calls Status on a sink, the sink forwards the
 * progress value to its delegate and returns the delegate's abort flag. Removing the last handler
 * releases the connection point, so a later add looks it up again.
 */
namespace braraVio.Interop.DbConvert {
  [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
  [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
  public sealed class _IOrgDbConvertEvents_SinkHelper : _IOrgDbConvertEvents {
    /// <summary>
    /// Set only after Advise returns, so until then Status reports no abort.
    /// </summary>
    public _IOrgDbConvertEvents_StatusEventHandler m_StatusDelegate;
    /// <summary>
    /// Cookie from Advise, which Unadvise needs to disconnect this sink.
    /// </summary>
    public int m_dwCookie;
    
    /// <summary>
    /// The out flag must be set on every path, so with no delegate the sink reports no abort.
    /// </summary>
    public void Status(double progress, out bool abort) {
      if (this.m_StatusDelegate != null) {
        this.m_StatusDelegate(progress, out abort);
        return;
      }
      abort = false;
    }
    
    internal _IOrgDbConvertEvents_SinkHelper() {
      this.m_dwCookie = 0;
      this.m_StatusDelegate = null;
    }
  }
  
  internal sealed partial class _IOrgDbConvertEvents_EventProvider : braraVio.Interop.DbConvert._IOrgDbConvertEvents_Event, System.IDisposable {
    /// <summary>
    /// If the target has been collected, Init casts null and the FindConnectionPoint call throws
    /// NullReferenceException.
    /// </summary>
    private System.WeakReference m_wkConnectionPointContainer;
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Null before the first add and after the last remove; add checks it to decide whether to call
    /// Init.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    
    private void Init() {
      System.Guid iid;
      System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint = default(System.Runtime.InteropServices.ComTypes.IConnectionPoint);
      // The interface id is built from a fixed byte table rather than parsed from text.
      iid = new System.Guid(new byte[] {
            198,
            8,
            94,
            121,
            135,
            119,
            103,
            79,
            131,
            126,
            231,
            37,
            69,
            187,
            209,
            174});
      ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(this.m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref iid, out connectionPoint);
      this.m_ConnectionPoint = connectionPoint;
      this.m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    public event _IOrgDbConvertEvents_StatusEventHandler Status {
      add {
        // Locking on the provider keeps adds and removes from racing over the list and the
        // connection point.
        lock (this) {
          if (this.m_ConnectionPoint == null) {
            this.Init();
          }
          braraVio.Interop.DbConvert._IOrgDbConvertEvents_SinkHelper h;
          h = new braraVio.Interop.DbConvert._IOrgDbConvertEvents_SinkHelper();
          int cookie;
          cookie = 0;
          // If Advise throws, the sink is never added to the list.
          this.m_ConnectionPoint.Advise(h, out cookie);
          h.m_dwCookie = cookie;
          h.m_StatusDelegate = value;
          this.m_aEventSinkHelpers.Add(h);
        }
      }
      remove {
        lock (this) {
          // A null list means nothing is connected, so remove does nothing.
          if (this.m_aEventSinkHelpers != null) {
            int len;
            len = this.m_aEventSinkHelpers.Count;
            int i;
            i = 0;
            if ((0 < len)) {
              do {
                braraVio.Interop.DbConvert._IOrgDbConvertEvents_SinkHelper h;
                h = ((braraVio.Interop.DbConvert._IOrgDbConvertEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                // Only the first sink whose delegate equals the given one is removed, so a handler
                // added twice needs two removes.
                if (((h.m_StatusDelegate != null)
                            && h.m_StatusDelegate.Equals(value))) {
                  this.m_aEventSinkHelpers.RemoveAt(i);
                  this.m_ConnectionPoint.Unadvise(h.m_dwCookie);
                  // len is the count before RemoveAt. With 2 handlers, removing one sees len 2 and
                  // breaks. Removing the other then sees len 1 and releases the connection.
                  if ((1 < len)) {
                    break;
                  }
                  System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                  this.m_ConnectionPoint = null;
                  this.m_aEventSinkHelpers = null;
                  break;
                }
                i = (i + 1);
              }
              while ((i < len));
            }
          }
        }
      }
    }
    
    /// <summary>
    /// The argument must implement IConnectionPointContainer, or this cast throws.
    /// </summary>
    public _IOrgDbConvertEvents_EventProvider(object connectionPointContainer) {
      this.m_wkConnectionPointContainer = new System.WeakReference(((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(connectionPointContainer)), false);
    }
    
    public void Dispose() {
      // Invokes Finalize on this instance through reflection, then suppresses finalization so the
      // GC does not call it again.
      typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
      System.GC.SuppressFinalize(this);
    }
  }
  
  [System.Runtime.InteropServices.Guid("8C875118-C99B-4565-975D-ABEEA81EAD8A")]
  [System.Runtime.InteropServices.ComImport()]
  [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
  public interface IOrgDbConvert {
    [System.Runtime.InteropServices.DispId(1)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    void Upgrade([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrFileName);
  }
  
  [System.Runtime.InteropServices.Guid("795E08C6-7787-4F67-837E-E72545BBD1AE")]
  [System.Runtime.InteropServices.ComImport()]
  [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
  [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
  public interface _IOrgDbConvertEvents {
    /// <summary>
    /// The sink implements this dispatch method, and the caller reads back the abort flag.
    /// </summary>
    [System.Runtime.InteropServices.DispId(1)]
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    void Status([System.Runtime.InteropServices.In()] double dblProgess, out bool pbAbort);
  }
  
  [System.Runtime.InteropServices.ComVisible(false)]
  public delegate void _IOrgDbConvertEvents_StatusEventHandler([System.Runtime.InteropServices.In()] double dblProgess, out bool pbAbort);
}
