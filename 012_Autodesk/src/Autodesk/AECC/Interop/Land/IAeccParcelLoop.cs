/*
 * Declares a COM parcel loop as an enumerable of parcel segment elements. It has a count and an
 * int indexer under DispId 0.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AECC.Interop.Land
{
	[TypeIdentifier]
	[Guid("E93202A8-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelLoop : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegmentElement this[[In] int nIndex]
		{
			get;
		}

		[DispId(10057400)]
		int Count
		{
			get;
		}
	}
}
