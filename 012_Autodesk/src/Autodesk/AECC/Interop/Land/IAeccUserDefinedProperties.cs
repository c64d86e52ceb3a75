/*
 * Declares a COM enumerable of user-defined properties with a count under DispId 10061601. The
 * default Item method takes a VARIANT index and returns one property.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E9320525-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	[DefaultMember("Item")]
	public interface IAeccUserDefinedProperties : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccUserDefinedProperty Item([MarshalAs(UnmanagedType.Struct)][In] object Index);

		[DispId(10061601)]
		int Count
		{
			get;
		}
	}
}
