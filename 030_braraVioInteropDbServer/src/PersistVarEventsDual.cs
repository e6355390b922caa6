using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {

	/// <summary>
	/// PersistVars events dual interface.
	/// </summary>
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation)]
	[Guid("CD805A83-6F5A-4A15-AB85-D45914A37AC2")]
	public interface PersistVarEventsDual
	{
		/// <summary>
		/// Value changed
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Changed();
	}

	/// <summary>
	/// PersistVars events dual interface.
	/// </summary>
	[ComVisible(false)]
	public delegate void PersistVarEventsDual_ChangedEventHandler();

}
