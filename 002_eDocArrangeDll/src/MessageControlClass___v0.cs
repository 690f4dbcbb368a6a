/*
 * Declares the COM interface through which managed code drives a message-output component. It
 * exposes properties for the output line limit, log file names, icon numbers and linked objects.
 * Its methods register controls under a name, set per-control options, write messages, step a
 * progress display and clear a control. Every member is marked InternalCall and has no managed
 * body, so each call goes through the runtime's COM wrapper to whatever object implements this
 * interface.
 */
namespace eDocArrangeDll
{
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	/// <summary>
	/// ComImport with this Guid binds the interface to an existing COM interface with that IID, and
	/// FHidden hides it from type-library browsers. Member order sets the vtable slots used by
	/// early-bound calls, so members must not be reordered, inserted or removed.
	/// </summary>
	[ComImport, Guid("8D6C29B4-4D3C-4D7C-A9EE-531315EB46BA"), TypeLibType(TypeLibTypeFlags.FHidden)]
	public interface MessageControlClass___v0
	{
		/// <summary>
		/// Each DispId is the dispatch identifier used for late-bound calls and must match the type
		/// library. The getter and setter share one id.
		/// </summary>
		[DispId(1745027097)]
		short OutputMaxLine { [DispId(1745027097), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1745027097), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
		
		/// <summary>
		/// Marshaled as a COM interface pointer in both directions.
		/// </summary>
		[DispId(1745027096)]
		LogOutClass RefLogOutClass { [DispId(1745027096), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(1745027096), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.Interface)] set; }
		
		/// <summary>
		/// BStr marshaling converts between .NET strings and COM BSTRs for both the getter and the
		/// setter.
		/// </summary>
		[DispId(1745027095)]
		string LogFileName { [DispId(1745027095), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1745027095), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }
		
		[DispId(1745027094)]
		string ErrLogFileName { [DispId(1745027094), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1745027094), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }
		
		/// <summary>
		/// Read-only, since only a getter is declared.
		/// </summary>
		[DispId(1745027093)]
		StructuredDataClass ControlReference { [DispId(1745027093), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		
		[DispId(1745027092)]
		string OutputContorol { [DispId(1745027092), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1745027092), MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }
		
		[DispId(1745027091)]
		short NormalIconNo { [DispId(1745027091), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1745027091), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
		
		[DispId(1745027090)]
		short ErrorIconNo { [DispId(1745027090), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1745027090), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
		
		[DispId(1745027089)]
		short WarningIconNo { [DispId(1745027089), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1745027089), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
		
		/// <summary>
		/// Every parameter is ref with In and Out, so the COM side may write values back into the
		/// caller's variables. vControl must be reachable through IDispatch. If vStatus is omitted,
		/// it defaults to "ALL".
		/// </summary>
		[DispId(1610809370), MethodImpl(MethodImplOptions.InternalCall)]
		void RegisterControl([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out, MarshalAs(UnmanagedType.IDispatch)] ref object vControl, [In, Out] ref enumMessageControlClassControlName vType, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("ALL")] ref string vStatus);
		
		/// <summary>
		/// As in RegisterControl, vStatus defaults to "ALL" when omitted, and the callee may write
		/// back to any argument.
		/// </summary>
		[DispId(1610809371), MethodImpl(MethodImplOptions.InternalCall)]
		void SetControlPropertyOfLog([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out] ref bool vSw, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("ALL")] ref string vStatus);
		
		[DispId(1610809372), MethodImpl(MethodImplOptions.InternalCall)]
		void SetControlPropertyOfListSequence([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out] ref bool vSequence, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("ALL")] ref string vStatus);
		
		[DispId(1610809373), MethodImpl(MethodImplOptions.InternalCall)]
		void SetControlPropertyOfLogFileName([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string vFileName, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("ALL")] ref string vStatus);
		
		/// <summary>
		/// vName is optional with no declared default. vStatus defaults to "OK", unlike the "ALL"
		/// default on the registration and setter methods.
		/// </summary>
		[DispId(1610809374), MethodImpl(MethodImplOptions.InternalCall)]
		void MessageOut([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vMessage, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string vName, [In, Out, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("OK")] ref string vStatus);
		
		/// <summary>
		/// Unlike MessageOut, all four strings are required, including vCategory.
		/// </summary>
		[DispId(1610809375), MethodImpl(MethodImplOptions.InternalCall)]
		void MessageOutSub([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vMessage, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string vCategory, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string vStatus);
		
		/// <summary>
		/// vMaxCount is passed as a 32-bit int by reference.
		/// </summary>
		[DispId(1610809376), MethodImpl(MethodImplOptions.InternalCall)]
		void ProgressStart([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName, [In, Out] ref int vMaxCount);
		
		[DispId(1610809377), MethodImpl(MethodImplOptions.InternalCall)]
		void ProgressNext([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName);
		
		[DispId(1610809378), MethodImpl(MethodImplOptions.InternalCall)]
		void ClearControl([In, Out, MarshalAs(UnmanagedType.BStr)] ref string vName);
	}
}
