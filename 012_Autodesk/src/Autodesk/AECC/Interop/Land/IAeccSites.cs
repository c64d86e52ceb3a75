/*
 * Declares a COM enumerable of sites with a count. The default Item method takes a VARIANT index
 * and returns one site.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E9320365-0084-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSites : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccSite Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(10050301)]
		int Count
		{
			get;
		}
	}
}
