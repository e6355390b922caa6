using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {

	/// <summary>
	/// PersistVar events dispatch interface.
	/// </summary>
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("EAEB4D7A-DB66-4FAF-A271-0DA6C2486975")]
	public interface PersistVarEventsDisp
	{
		/// <summary>
		/// Value changed
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Changed();
	}

	/// <summary>
	/// PersistVar events dispatch interface.
	/// </summary>
	[ComVisible(false)]
	public delegate void PersistVarEventsDisp_ChangedEventHandler();

}
