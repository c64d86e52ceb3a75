/*
 * Declares a COM site entity with a read-write name and two read-only collections: its parcels and
 * its parcel segments. The name's marshalling and DispId appear on the property and on each
 * accessor.
 */
using System;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E9320364-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	public interface IAeccSite : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		[param: MarshalAs(UnmanagedType.BStr)]
		[param: In]
		[DispId(10000051)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Name
		{
			[DispId(10000051)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(10000051)]
			[param: MarshalAs(UnmanagedType.BStr)]
			[param: In]
			set;
		}

		/// <summary>
		/// Returns the collection whose default Item method takes a VARIANT index and returns a
		/// parcel.
		/// </summary>
		[DispId(10050201)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcels Parcels
		{
			get;
		}

		/// <summary>
		/// Returns the segments as a collection indexed by int, each enumerable into line or curve
		/// elements.
		/// </summary>
		[DispId(10050202)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegments ParcelSegments
		{
			get;
		}

	}
}
