/*
 * Connects .NET event handlers to COM connection points for three event source interfaces: two
 * parser interfaces and one table interface. Each provider class holds a weak reference to a COM
 * object that acts as a connection-point container. The first handler added to any of its events
 * looks up the connection point, and each add then creates a fresh sink helper, advises it, and
 * stores the handler in that sink's single matching delegate field. When the COM source raises an
 * event it calls the sink's method, which forwards the arguments to the delegate if one is set.
 * Removing a handler unadvises its sink by cookie, and removing the final sink releases the
 * connection point so that a later add starts over.
 */
#pragma warning disable 1587
#region Imports

using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.ComponentModel.Design;

#endregion

namespace braraVio.Interop.DbServer {

#region Custom 'Event' source interface, Interface not marked as hidden

/// <summary>
/// Generated a strongly type event-handler class for events on event source interface ParserEventsDisp
/// </summary>
internal sealed partial class ParserEventsDisp_EventProvider : global::braraVio.Interop.DbServer.ParserEventsDisp_Event, IDisposable {
	
	#region Private variables
	
	/// <summary>
	///  Holds a reference to the source connectionpoint container target object. 
	/// </summary>
	private WeakReference m_wkConnectionPointContainer;
	
	/// <summary>
	/// Holds list of registered SinkHelpers.
	/// </summary>
	private ArrayList m_aEventSinkHelpers;
	
	/// <summary>
	/// Holds ConnectionPoint that have been advised on.
	/// </summary>
	private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
	
	#endregion

	#region Constructor, Init and Destructor methods
	
	#region Private method that fetches the connectionpoint
	/// <summary>
	/// Looks up the connection point for this provider's event interface and starts an empty sink
	/// list. It runs only from an add accessor, under the lock, when m_ConnectionPoint is null: on
	/// the first add, or on the first add after the last sink was removed. If the weakly held
	/// container has been collected, Target is null and the call on it throws before any field
	/// changes.
	/// </summary>
	private void Init() {
		global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
		// The Guid(byte[]) constructor needs exactly 16 bytes, and the resulting identifier is
		// passed by ref to FindConnectionPoint to pick the outgoing interface that the sinks
		// implement.
		Guid eventsGuid = new Guid(new byte[] { 20, 131, 209, 203, 132, 224, 4, 64, 173, 162, 223, 65, 28, 27, 247, 64 });

		((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)
			(m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref eventsGuid, out tmpConnectionPoint);
		// This is set only after the lookup returns, so a failed lookup leaves the connection
		// point null and the next add runs Init again.
		m_ConnectionPoint = tmpConnectionPoint;
		// A fresh list replaces any earlier one; that is harmless because the remove path nulls
		// this list together with the connection point.
		m_aEventSinkHelpers = new ArrayList();
	}
	#endregion
	
	#region Constructor
	
	/// <summary>
	/// Constructor for generated class. 
	/// </summary>
	/// <param name="tmpObj"> The COM object that we want to connect events from, this object must implement IConnectionPointContainer to provide access to the underlying ConnectionPoint.</param>
	public ParserEventsDisp_EventProvider(object tmpObj) {
		// The cast runs here, so an object without IConnectionPointContainer fails at construction
		// with InvalidCastException rather than at the first add. The reference is weak and does
		// not track resurrection, so this provider does not keep the COM object alive.
		m_wkConnectionPointContainer = new WeakReference((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)tmpObj, false);
	}
	
	#endregion
	
	#region Destructor
	
	/// <summary>
	/// Dispose method that unadvise the eventvector.
	/// </summary>
	public void Dispose() {
		// MethodInfo.Invoke on the virtual Object.Finalize dispatches to the most derived override
		// for this instance, so any finalizer the type declares runs now on the calling thread;
		// with none, Object.Finalize does nothing. Finalization is then suppressed so the garbage
		// collector does not run it again.
		typeof(object).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(this, null);
		// Suppress finalization of this disposed instance.
		GC.SuppressFinalize(this);
	}
	
	#endregion
	
	#endregion

	#region ParserEventsDisp_Event Members
	
	#region MsgBox Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event ParserEventsDisp_MsgBoxEventHandler MsgBox {
		// Each handler gets its own sink helper and its own Advise call. Two handlers therefore
		// mean two sinks called per event, and adding the same handler twice advises two sinks.
		add {
			// Locking on the provider serialises add and remove across all its events, because
			// they share one connection point and one sink list.
			lock (this) {
				// A null connection point means no sink is advised, either because nothing was
				// added yet or because the last removal released it.
				if (m_ConnectionPoint == null) 
					Init();
				ParserEventsDisp_SinkHelper tmpSinkHelper = new ParserEventsDisp_SinkHelper();
				int cookie = 0;

				// Advise happens before the delegate is stored; a callback arriving in between
				// finds a null delegate and is skipped. If Advise throws, the sink never reaches
				// the list.
				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				// The cookie is the only handle Unadvise accepts later, so it travels with the
				// sink.
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_MsgBoxDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Finds the first sink whose delegate for this event equals the handler, drops it and
		// unadvises it. A handler never added, or already removed, matches nothing, and the call
		// then does nothing. Delegate equality compares target and method, so a new delegate made
		// from the same method on the same object still matches.
		remove {
			lock (this) {
				// A null list means Init has not run since the last full release, so there is
				// nothing to unadvise.
				if (m_aEventSinkHelpers == null) 
					return;
				// cnt counts sinks for every event of this provider. Example: with one MsgBox sink
				// and one ClientText sink, removing the MsgBox handler sees cnt 2 and keeps the
				// connection point; removing the ClientText handler next sees cnt 1 and releases
				// it.
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					// Sinks added through the other event have a null MsgBox delegate, so the null
					// test passes over them.
					ParserEventsDisp_SinkHelper tmpSinkHelper = (ParserEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_MsgBoxDelegate != null && tmpSinkHelper.m_MsgBoxDelegate.Equals(value)) {
						// RemoveAt shifts later entries down, which does not disturb the loop
						// because it breaks right after.
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						// cnt was taken before RemoveAt, so 1 means the list is now empty.
						if (cnt == 1) {
							// This drops the runtime-callable wrapper's reference on the
							// connection point. Nulling both fields makes the next add run Init
							// and fetch the connection point again.
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						// Only one sink goes per call, matching the one sink each add creates.
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region ClientText Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event ParserEventsDisp_ClientTextEventHandler ClientText {
		// Same pattern as MsgBox, with the handler stored in the sink's ClientText field; MsgBox
		// and ClientText sinks share one list and one connection point.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				ParserEventsDisp_SinkHelper tmpSinkHelper = new ParserEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_ClientTextDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Matches only sinks whose ClientText delegate equals the handler and leaves MsgBox sinks
		// alone, but the release on cnt 1 counts both kinds.
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					ParserEventsDisp_SinkHelper tmpSinkHelper = (ParserEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_ClientTextDelegate != null && tmpSinkHelper.m_ClientTextDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#endregion
}

#endregion

#region Event Interface, Interface not marked as hidden

/// <summary>
/// Class ParserEventsDual_SinkHelper.
/// Sinkhelper that implements event interface ParserEventsDual.
///</summary>
[TypeLibType(TypeLibTypeFlags.FHidden)]
[ClassInterface(ClassInterfaceType.None)]
public sealed class ParserEventsDual_SinkHelper : ParserEventsDual {
	#region Event Handlers
	
	/// <summary>
	/// A sink has at most one of these delegates set: the one for the event it was added through.
	/// The fields are public so the provider can fill them after Advise.
	/// </summary>
	public ParserEventsDual_MsgBoxEventHandler m_MsgBoxDelegate;
	public ParserEventsDual_ClientTextEventHandler m_ClientTextDelegate;
	/// <summary>
	/// Holds the Advise cookie, which the provider reads back for Unadvise; it is 0 until the
	/// provider sets it.
	/// </summary>
	public int m_dwCookie;
	/// <summary>
	/// The COM source calls this on every advised sink, and the null check makes sinks created for
	/// ClientText ignore it.
	/// </summary>
	public void MsgBox(object varMsg) {
		if (this.m_MsgBoxDelegate != null) {
			this.m_MsgBoxDelegate(varMsg);
		}
	}
	/// <summary>
	/// RetVal is ref on the COM side but out for the delegate, so a handler must assign it. With no
	/// delegate set, RetVal keeps what the caller passed in: for example, "abc" stays "abc".
	/// </summary>
	public void ClientText(string SQL, ref string RetVal) {
		if (this.m_ClientTextDelegate != null) {
			this.m_ClientTextDelegate(SQL, out RetVal);
		}
	}
	
	#endregion
	
	#region Constructor
	/// <summary>
	/// Constructor for ParserEventsDual_SinkHelper class.
	/// </summary>
	internal ParserEventsDual_SinkHelper() {
		// These equal the field defaults; the provider fills in the cookie and one delegate after
		// Advise.
		m_dwCookie = 0;
		m_MsgBoxDelegate = null;
		m_ClientTextDelegate = null;
	}
	#endregion
}
#endregion

#region Custom 'Event' source interface
/// <summary>
/// Generated strongly type event-handler class for events on event source interface ParserEventsDual
/// </summary>
internal sealed partial class ParserEventsDual_EventProvider : global::braraVio.Interop.DbServer.ParserEventsDual_Event, IDisposable {
	
	#region Private variables
	
	/// <summary>
	///  Holds a reference to the source connectionpoint container target object. 
	/// </summary>
	private WeakReference m_wkConnectionPointContainer;
	
	/// <summary>
	/// Holds list of registered SinkHelpers.
	/// </summary>
	private ArrayList m_aEventSinkHelpers;
	
	/// <summary>
	/// Holds ConnectionPoint that have been advised on.
	/// </summary>
	private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
	
	#endregion

	#region Constructor, Init and Destructor methods
	
	#region Private method that fetches the connectionpoint
	/// <summary>
	/// Same lazy lookup as the other providers, with this interface's identifier. It runs only from
	/// an add accessor while the connection point is null, and it throws if the weakly held
	/// container is gone.
	/// </summary>
	private void Init() {
		global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
		// A 16-byte array passed to Guid(byte[]) gives the identifier handed to
		// FindConnectionPoint.
		Guid eventsGuid = new Guid(new byte[] { 9, 149, 203, 35, 46, 45, 111, 67, 130, 220, 73, 194, 62, 192, 190, 128 });

		((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)
			(m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref eventsGuid, out tmpConnectionPoint);
		// The list is created only after the lookup succeeds, so a throwing lookup leaves both
		// fields null.
		m_ConnectionPoint = tmpConnectionPoint;
		m_aEventSinkHelpers = new ArrayList();
	}
	#endregion
	
	#region Constructor
	
	/// <summary>
	/// Constructor for generated class. 
	/// </summary>
	/// <param name="tmpObj"> The COM object that we want to connect events from, this object must implement IConnectionPointContainer to provide access to the underlying ConnectionPoint.</param>
	public ParserEventsDual_EventProvider(object tmpObj) {
		// The cast fails here for an object lacking IConnectionPointContainer. The weak reference
		// lets the COM object be collected while this provider lives.
		m_wkConnectionPointContainer = new WeakReference((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)tmpObj, false);
	}
	
	#endregion
	
	#region Destructor
	
	/// <summary>
	/// Dispose method that unadvise the eventvector.
	/// </summary>
	public void Dispose() {
		// The reflective call reaches this instance's Finalize override through virtual dispatch;
		// the suppression that follows keeps the garbage collector from calling it again.
		typeof(object).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(this, null);
		// Suppress finalization of this disposed instance.
		GC.SuppressFinalize(this);
	}
	
	#endregion
	
	#endregion

	#region ParserEventsDual_Event Members
	
	#region MsgBox Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event ParserEventsDual_MsgBoxEventHandler MsgBox {
		// Each add advises a separate ParserEventsDual_SinkHelper that carries only the MsgBox
		// delegate.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				ParserEventsDual_SinkHelper tmpSinkHelper = new ParserEventsDual_SinkHelper();
				int cookie = 0;

				// If Advise throws, nothing has been added to the list, so state stays consistent
				// with the sinks actually advised.
				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_MsgBoxDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Removes one matching sink. With cnt 1 the list empties, the connection point is
		// released, and both fields return to null.
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				// cnt spans MsgBox and ClientText sinks alike, so the connection point is kept
				// while any sink of either kind remains.
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					ParserEventsDual_SinkHelper tmpSinkHelper = (ParserEventsDual_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_MsgBoxDelegate != null && tmpSinkHelper.m_MsgBoxDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						// cnt is the count before RemoveAt, so only removing the sole remaining
						// sink releases the connection point.
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region ClientText Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event ParserEventsDual_ClientTextEventHandler ClientText {
		// ClientText sinks are advised the same way. A ClientText handler must assign RetVal,
		// since the sink passes it as out.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				ParserEventsDual_SinkHelper tmpSinkHelper = new ParserEventsDual_SinkHelper();
				int cookie = 0;

				// The cookie returned here is the one later given to Unadvise for this sink.
				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_ClientTextDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Removing an unknown handler, or removing before any add, does nothing: the list is null
		// or nothing matches.
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					ParserEventsDual_SinkHelper tmpSinkHelper = (ParserEventsDual_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_ClientTextDelegate != null && tmpSinkHelper.m_ClientTextDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						// After this release, adding any handler again calls Init and performs a
						// fresh FindConnectionPoint.
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#endregion
}

#endregion

#region Event Interface, Interface not marked as hidden

/// <summary>
/// Class TableEventsDisp_SinkHelper.
/// Sinkhelper that implements event interface TableEventsDisp.
///</summary>
[TypeLibType(TypeLibTypeFlags.FHidden)]
[ClassInterface(ClassInterfaceType.None)]
public sealed class TableEventsDisp_SinkHelper : TableEventsDisp {
	#region Event Handlers
	
	/// <summary>
	/// There are eight delegate fields, one per table event. Each sink sets just one of them, and
	/// calls for the others fall through the null checks.
	/// </summary>
	public TableEventsDisp_ChangedEventHandler m_ChangedDelegate;
	public TableEventsDisp_BeforeWriteEventHandler m_BeforeWriteDelegate;
	public TableEventsDisp_BeforeInsertEventHandler m_BeforeInsertDelegate;
	public TableEventsDisp_SearchingTextEventHandler m_SearchingTextDelegate;
	public TableEventsDisp_ReindexingEventHandler m_ReindexingDelegate;
	public TableEventsDisp_ModifyingFieldsEventHandler m_ModifyingFieldsDelegate;
	public TableEventsDisp_BeforeDeleteEventHandler m_BeforeDeleteDelegate;
	public TableEventsDisp_LookupValueListChangedEventHandler m_LookupValueListChangedDelegate;
	/// <summary>
	/// Holds the Advise cookie for this sink; it is 0 until the provider stores it.
	/// </summary>
	public int m_dwCookie;
	/// <summary>
	/// Forwards the change value unchanged to the handler, if this sink has one.
	/// </summary>
	public void Changed(OrgDbTableChangedEnum change) {
		if (this.m_ChangedDelegate != null) {
			this.m_ChangedDelegate(change);
		}
	}
	/// <summary>
	/// bSkipAction goes to the handler by reference, so whatever the handler leaves in it is what
	/// the COM source reads after the call. With no handler, the flag keeps its incoming value.
	/// </summary>
	public void BeforeWrite(ref bool bSkipAction) {
		if (this.m_BeforeWriteDelegate != null) {
			this.m_BeforeWriteDelegate(ref bSkipAction);
		}
	}
	/// <summary>
	/// Same by-reference flag pattern as BeforeWrite, for inserts.
	/// </summary>
	public void BeforeInsert(ref bool bSkipAction) {
		if (this.m_BeforeInsertDelegate != null) {
			this.m_BeforeInsertDelegate(ref bSkipAction);
		}
	}
	/// <summary>
	/// The search text is passed through as is, and the handler may change bSkipAction, which flows
	/// back by reference.
	/// </summary>
	public void SearchingText(string SearchText, ref bool bSkipAction) {
		if (this.m_SearchingTextDelegate != null) {
			this.m_SearchingTextDelegate(SearchText, ref bSkipAction);
		}
	}
	/// <summary>
	/// Here bSkipAction is a by-value parameter, so a handler's change to it does not reach the COM
	/// source.
	/// </summary>
	public void Reindexing(Index newIndex, bool bSkipAction) {
		if (this.m_ReindexingDelegate != null) {
			this.m_ReindexingDelegate(newIndex, bSkipAction);
		}
	}
	/// <summary>
	/// Modifying is passed through by value.
	/// </summary>
	public void ModifyingFields(bool Modifying) {
		if (this.m_ModifyingFieldsDelegate != null) {
			this.m_ModifyingFieldsDelegate(Modifying);
		}
	}
	/// <summary>
	/// Same by-reference flag pattern as BeforeWrite, for deletes.
	/// </summary>
	public void BeforeDelete(ref bool bSkipAction) {
		if (this.m_BeforeDeleteDelegate != null) {
			this.m_BeforeDeleteDelegate(ref bSkipAction);
		}
	}
	/// <summary>
	/// The Field argument is handed straight to the handler.
	/// </summary>
	public void LookupValueListChanged(Field newLookupField) {
		if (this.m_LookupValueListChangedDelegate != null) {
			this.m_LookupValueListChangedDelegate(newLookupField);
		}
	}
	
	#endregion
	
	#region Constructor
	/// <summary>
	/// Constructor for TableEventsDisp_SinkHelper class.
	/// </summary>
	internal TableEventsDisp_SinkHelper() {
		// These equal the field defaults; the provider sets the cookie and one delegate after
		// Advise.
		m_dwCookie = 0;
		m_ChangedDelegate = null;
		m_BeforeWriteDelegate = null;
		m_BeforeInsertDelegate = null;
		m_SearchingTextDelegate = null;
		m_ReindexingDelegate = null;
		m_ModifyingFieldsDelegate = null;
		m_BeforeDeleteDelegate = null;
		m_LookupValueListChangedDelegate = null;
	}
	#endregion
}
#endregion

#region Custom 'Event' source interface
/// <summary>
/// Generated strongly type event-handler class for events on event source interface TableEventsDisp
/// </summary>
internal sealed partial class TableEventsDisp_EventProvider : global::braraVio.Interop.DbServer.TableEventsDisp_Event, IDisposable {
	
	#region Private variables
	
	/// <summary>
	///  Holds a reference to the source connectionpoint container target object. 
	/// </summary>
	private WeakReference m_wkConnectionPointContainer;
	
	/// <summary>
	/// Holds list of registered SinkHelpers.
	/// </summary>
	private ArrayList m_aEventSinkHelpers;
	
	/// <summary>
	/// Holds ConnectionPoint that have been advised on.
	/// </summary>
	private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
	
	#endregion

	#region Constructor, Init and Destructor methods
	
	#region Private method that fetches the connectionpoint
	/// <summary>
	/// Fetches the table event connection point and creates the sink list. It runs only under the
	/// lock from an add, when no connection point is held.
	/// </summary>
	private void Init() {
		global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
		// The Guid(byte[]) constructor requires 16 bytes; the identifier selects the table event
		// interface on the container.
		Guid eventsGuid = new Guid(new byte[] { 45, 180, 62, 3, 63, 62, 30, 79, 163, 108, 250, 197, 22, 215, 251, 3 });

		((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)
			(m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref eventsGuid, out tmpConnectionPoint);
		m_ConnectionPoint = tmpConnectionPoint;
		m_aEventSinkHelpers = new ArrayList();
	}
	#endregion
	
	#region Constructor
	
	/// <summary>
	/// Constructor for generated class. 
	/// </summary>
	/// <param name="tmpObj"> The COM object that we want to connect events from, this object must implement IConnectionPointContainer to provide access to the underlying ConnectionPoint.</param>
	public TableEventsDisp_EventProvider(object tmpObj) {
		// The constructor only stores a weak reference; no connection point is fetched until a
		// handler is added.
		m_wkConnectionPointContainer = new WeakReference((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)tmpObj, false);
	}
	
	#endregion
	
	#region Destructor
	
	/// <summary>
	/// Dispose method that unadvise the eventvector.
	/// </summary>
	public void Dispose() {
		// Invoking Object.Finalize through reflection dispatches virtually to this instance's
		// override. Suppression then prevents a second run by the garbage collector.
		typeof(object).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(this, null);
		// Suppress finalization of this disposed instance.
		GC.SuppressFinalize(this);
	}
	
	#endregion
	
	#endregion

	#region TableEventsDisp_Event Members
	
	#region Changed Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_ChangedEventHandler Changed {
		// Each of the eight events adds a sink in this same way, so N handlers across all events
		// mean N advised sinks in one list.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_ChangedDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Matches on the Changed delegate only. Sinks for the other seven events have it null and
		// are skipped.
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				// Example: with one Changed sink and one BeforeWrite sink, removing Changed sees
				// cnt 2 and keeps the connection point; removing BeforeWrite then sees cnt 1 and
				// releases it.
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_ChangedDelegate != null && tmpSinkHelper.m_ChangedDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region BeforeWrite Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_BeforeWriteEventHandler BeforeWrite {
		// A BeforeWrite handler receives bSkipAction by reference through its sink.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_BeforeWriteDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					// Delegate equality compares target and method, so removing a handler added
					// twice drops only the first of its two sinks.
					if (tmpSinkHelper.m_BeforeWriteDelegate != null && tmpSinkHelper.m_BeforeWriteDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region BeforeInsert Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_BeforeInsertEventHandler BeforeInsert {
		// Same advise-then-store order as the other events, so a callback before the store hits a
		// null delegate.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_BeforeInsertDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_BeforeInsertDelegate != null && tmpSinkHelper.m_BeforeInsertDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region SearchingText Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_SearchingTextEventHandler SearchingText {
		// The sink passes the search text and a by-reference bSkipAction to this handler.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_SearchingTextDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_SearchingTextDelegate != null && tmpSinkHelper.m_SearchingTextDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region Reindexing Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_ReindexingEventHandler Reindexing {
		// Reindexing handlers get bSkipAction by value and cannot send a value back through it.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_ReindexingDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_ReindexingDelegate != null && tmpSinkHelper.m_ReindexingDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region ModifyingFields Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_ModifyingFieldsEventHandler ModifyingFields {
		// Each ModifyingFields handler is advised as a separate sink.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_ModifyingFieldsDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_ModifyingFieldsDelegate != null && tmpSinkHelper.m_ModifyingFieldsDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region BeforeDelete Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_BeforeDeleteEventHandler BeforeDelete {
		// BeforeDelete handlers get bSkipAction by reference, like BeforeWrite and BeforeInsert.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_BeforeDeleteDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_BeforeDeleteDelegate != null && tmpSinkHelper.m_BeforeDeleteDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#region LookupValueListChanged Members
	
	/// <summary>
	/// Event trigged by generated SinkHelper
	/// </summary>
	public event TableEventsDisp_LookupValueListChangedEventHandler LookupValueListChanged {
		// The last event follows the same lazy Init and one-sink-per-handler pattern.
		add {
			lock (this) {
				if (m_ConnectionPoint == null) 
					Init();
				TableEventsDisp_SinkHelper tmpSinkHelper = new TableEventsDisp_SinkHelper();
				int cookie = 0;

				m_ConnectionPoint.Advise(tmpSinkHelper, out cookie);
				tmpSinkHelper.m_dwCookie = cookie;
				tmpSinkHelper.m_LookupValueListChangedDelegate = value;
				m_aEventSinkHelpers.Add(tmpSinkHelper);
			}
		}
		
		// Removing before any add finds a null list and returns.
		remove {
			lock (this) {
				if (m_aEventSinkHelpers == null) 
					return;
				// cnt covers sinks of all eight events, not only LookupValueListChanged.
				int cnt = m_aEventSinkHelpers.Count;
				for (int index = 0; index < cnt; index++) {
					TableEventsDisp_SinkHelper tmpSinkHelper = (TableEventsDisp_SinkHelper)m_aEventSinkHelpers[index];

					if (tmpSinkHelper.m_LookupValueListChangedDelegate != null && tmpSinkHelper.m_LookupValueListChangedDelegate.Equals(value)) {
						m_aEventSinkHelpers.RemoveAt(index);
						m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
						// Only when this was the final sink of any kind is the connection point
						// released and both fields nulled, so the next add starts over with Init.
						if (cnt == 1) {
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
	}
	
	#endregion
	
	#endregion
}

#endregion

}
#pragma warning restore 1587
