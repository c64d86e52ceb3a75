/*
 * Declares a COM enumerable of parcel segment labels that exposes only a count.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Land
{
	[TypeIdentifier]
	[Guid("E9320483-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[DefaultMember("Item")]
	public interface IAeccParcelSegmentLabels : IEnumerable
	{
		[DispId(10059801)]
		int Count
		{
			get;
		}

	}
}
