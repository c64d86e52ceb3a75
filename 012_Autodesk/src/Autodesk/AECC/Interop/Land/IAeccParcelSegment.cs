/*
 * Declares a COM parcel segment entity that has a handle, an element count and segment labels. It
 * is also enumerable, and its elements are reached by int index through Item.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

using Autodesk.AEC.Interop.Base;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E93202A1-0084-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccParcelSegment : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject, IEnumerable
	{
		[DispId(1024)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Handle
		{
			get;
		}


		/// <summary>
		/// DefaultMember names Item, so late-bound callers can index the segment directly; DispId 0
		/// marks Item as the COM default member.
		/// </summary>
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegmentElement Item([In] int Index);

		[DispId(10049101)]
		int Count
		{
			get;
		}

		[DispId(10049102)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegmentLabels SegmentLabels
		{
			get;
		}
	}
}
