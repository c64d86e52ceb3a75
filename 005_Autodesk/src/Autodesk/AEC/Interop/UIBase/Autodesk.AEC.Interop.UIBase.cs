/*
 * Declares a COM interface that the runtime matches to the host's document type by GUID. It
 * exposes one Database getter at dispatch ID 67, returned as a COM interface pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AEC.Interop.UIBase
{
	[TypeIdentifier]
	[Guid("E8CAE107-BF69-431B-9153-1FF0DEF8F613")]
	[ComImport]
	public interface IAecBaseDocument : IAecDocument, IAcadDocument, IAcadDatabase
	{
		AcadDatabase Database
		{
			[DispId(67)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
		}
	}
}
