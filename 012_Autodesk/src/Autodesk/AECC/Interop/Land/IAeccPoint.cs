/*
 * Declares a COM point entity that adds a read-write Description to the entity members it
 * inherits. The BSTR marshalling and DispId 65536 appear on the property and again on each
 * accessor.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[TypeIdentifier]
	[Guid("E93202AE-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccPoint : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		[return: MarshalAs(UnmanagedType.BStr)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[DispId(65536)]
		string Description
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(65536)]
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[DispId(65536)]
			set;
		}
	}
}
