/*
 * Declares COM unit and zone settings whose only member returns the coordinate system settings,
 * where CSCode is read or written.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E9320325-0084-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSettingsUnitZone
	{
		[DispId(10017206)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccSettingsCoordinateSystem CoordinateSystem
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(10017206)]
			get;
		}
	}
}
