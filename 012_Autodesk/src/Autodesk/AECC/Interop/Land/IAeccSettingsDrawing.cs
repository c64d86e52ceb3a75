/*
 * Declares COM drawing settings that lead to two child settings objects. One is the unit and zone
 * settings, which in turn hold the coordinate system settings. The other is the transformation
 * settings.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E9320340-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	public interface IAeccSettingsDrawing
	{
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(10018901)]
		AeccSettingsUnitZone UnitZoneSettings
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(10018901)]
			get;
		}

		/// <summary>
		/// Returns the object that holds the ApplyTransformSettings flag.
		/// </summary>
		[DispId(10018902)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccSettingsTransformation TransformationSettings
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(10018902)]
			get;
		}
	}
}
