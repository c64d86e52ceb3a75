/*
 * Declares a straight parcel segment element with start and end X/Y coordinates. It shares DispIds
 * 10048901 to 10048904 with the curve element but has no bulge.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Land
{
	[ComImport]
	[Guid("E93202A5-0084-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	public interface IAeccParcelSegmentLine : IAeccParcelSegmentElement
	{
		[DispId(10048901)]
		double StartX
		{
			get;
		}

		[DispId(10048902)]
		double StartY
		{
			get;
		}

		[DispId(10048903)]
		double EndX
		{
			get;
		}

		[DispId(10048904)]
		double EndY
		{
			get;
		}
	}
}
