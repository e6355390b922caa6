using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Reflection;

namespace braraVio.Interop.DbServer {
	/// <summary>
	/// PersistVar object.
	/// </summary>
	[ComImport]
	[Guid("E747DDDE-B189-4B22-955D-3E48F32F1BFA")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces("braraVio.Interop.DbServer.PersistVarEventsDisp\0braraVio.Interop.DbServer.PersistVarEventsDual\0\0")]
	[DefaultMember("Value")]
	public partial class PersistVarClass : _PersistVar, PersistVar, PersistVarEventsDisp_Event, PersistVarEventsDual_Event 
	{
		//	Methods
		/// <summary>
		/// Drop this PersistVar object.
		/// </summary>
		[DispId(1610743810)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Drop();

		//	Property Accessors
		/// <summary>
		/// <b>[Get]</b> ParserRequest object.
		/// </summary>
		/// <returns>
		/// The associated ParserRequest object, or <b>null</b> if<br />
		/// there is no associated ParserRequest object.<br />
		/// Note: A new ParserRequest object is returned for each request.<br />
		/// </returns>
		[DispId(1610743819)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ParserRequest get_ParserRequest();

		//	Methods
		/// <summary>
		/// Assign a value to this PersistVar object.
		/// </summary>
		/// <param name="varValue">
		/// [in]<br />
		/// Enum: Any valid value other than Nothing or&#160;<b>DBNULL</b>.<br />
		/// <br />
		/// Value to assign to this PersistVar.
		/// </param>
		[DispId(1610743823)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Select(
			[MarshalAs(UnmanagedType.Struct)][In]object varValue);

		/// <summary>
		/// Select a new value for this variable from it's values collection.<br />
		/// <br />
		/// For&#160;use if this variable has multiple values defined by the server.<br />
		/// In this case, the first call will select the first (index¡7), <br />
		/// second call will select the second (index¡7), and so on. No error <br />
		/// is generated if lIndex exceeds the number of defined values. <br />
		/// </summary>
		/// <param name="lIndex">
		/// [in]<br />
		/// Enum: Number: Index of value in this PersistVar, normally¡8.
		/// </param>
		[DispId(1610743824)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SelectIndex([In]int lIndex);

		//	Property Accessors
		/// <summary>
		/// <b>[Set]</b> ParserRequest object.
		/// </summary>
		/// <param name="ppParserRequest">
		/// [in]<br />
		/// ParserRequest to associate with this PersistVar.
		/// </param>
		[DispId(1610743819)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		public virtual extern void set_ParserRequest(
			[MarshalAs(UnmanagedType.Struct)][In]object ppParserRequest);

	}
}
