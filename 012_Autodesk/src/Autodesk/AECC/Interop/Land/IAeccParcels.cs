/*
 * Declares a COM enumerable of parcels with a count and a parcels properties object. The default
 * Item method takes a VARIANT index and returns one parcel.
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
	[Guid("E93202AB-0084-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccParcels : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcel Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(10050101)]
		int Count
		{
			get;
		}

		/// <summary>
		/// Returns one properties object for the whole collection rather than one per parcel.
		/// </summary>
		[DispId(10050102)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelsProperties Properties
		{
			get;
		}
	}
}
