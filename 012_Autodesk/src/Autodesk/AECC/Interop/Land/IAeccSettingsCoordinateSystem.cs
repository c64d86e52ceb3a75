/*
 * Declares a COM coordinate system setting with a single read-write string, CSCode. It is
 * marshalled as a BSTR in both directions under DispId 10017101.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E9320324-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	public interface IAeccSettingsCoordinateSystem
	{
		[return: MarshalAs(UnmanagedType.BStr)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[DispId(10017101)]
		string CSCode
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(10017101)]
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[DispId(10017101)]
			set;
		}
	}
}
