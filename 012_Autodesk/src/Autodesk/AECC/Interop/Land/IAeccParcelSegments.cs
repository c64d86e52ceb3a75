/*
 * Declares a COM enumerable of parcel segments with a count. Each segment is fetched by int index
 * through the default Item method under DispId 0.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E93202A7-0084-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[DefaultMember("Item")]
	[ComImport]
	public interface IAeccParcelSegments : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegment Item([In] int Index);

		[DispId(10049906)]
		int Count
		{
			get;
		}
	}
}
