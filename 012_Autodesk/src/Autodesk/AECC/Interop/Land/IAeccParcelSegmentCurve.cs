/*
 * Declares a curved parcel segment element with start and end X/Y coordinates and a bulge. Its
 * coordinate DispIds match those of the line element.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Land
{
	[TypeIdentifier]
	[Guid("E93202A6-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelSegmentCurve : IAeccParcelSegmentElement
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

		[DispId(10049801)]
		double Bulge
		{
			get;
		}
	}
}
