/*
 * Declares a COM interface through which managed code hands strings to a native translation
 * component and gets translated strings back, marshalled as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace LVXHELPERLib
{
	/// <summary>
	/// This GUID must match the native interface identifier, or casting a COM object to this
	/// interface fails.
	/// </summary>
	[Guid("7BEB42AC-182F-4ABD-9C88-D6F59B0F6656")]
	[TypeLibType(4160)]
	[ComImport]
	public interface IXlateHelper
	{
		/// <summary>
		/// Each method is InternalCall, so the runtime forwards calls to the underlying COM object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1)]
		void SetEnginePair([In][MarshalAs(UnmanagedType.BStr)] string bstrPair);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string SyncTranslate([In][MarshalAs(UnmanagedType.BStr)] string bstrSrc);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(3)]
		void EditCommonPreferences();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(4)]
		int IsEngineAvailable([In][MarshalAs(UnmanagedType.BStr)] string bstrPair);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(5)]
		string GetEngineName([In][MarshalAs(UnmanagedType.BStr)] string bstrPair);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(6)]
		string SyncTranslateForWord([In][MarshalAs(UnmanagedType.BStr)] string bstrSrc);
	}
}
