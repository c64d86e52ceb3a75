/*
 * Declares a COM document interface that adds a read-only Database property to the document and
 * database members it inherits.
 */
using System;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AEC.Interop.UIBase
{
	[Guid("E8C6E107-BF69-431B-9153-1FF0DEF8F613")]
	[TypeIdentifier]
	[ComImport]
	public interface IAecBaseDocument : IAecDocument, IAcadDocument, IAcadDatabase
	{
		/// <summary>
		/// The DispId must match the one the COM server publishes, because calls through IDispatch
		/// find the property by this number.
		/// </summary>
		[DispId(67)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AcadDatabase Database
		{
			get;
		}
	}
}
