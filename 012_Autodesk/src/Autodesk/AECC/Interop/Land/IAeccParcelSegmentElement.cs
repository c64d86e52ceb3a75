/*
 * Declares the base COM interface for parcel segment elements, exposing only the segment that owns
 * the element.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E93202A0-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	public interface IAeccParcelSegmentElement
	{
		[DispId(10048906)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegment ParcelSegment
		{
			get;
		}
	}
}
