/*
 * Declares COM transformation settings with one read-write flag, ApplyTransformSettings. It is
 * marshalled as a VARIANT_BOOL, so true and false cross COM as -1 and 0.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E9320326-0084-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSettingsTransformation
	{
		[DispId(10017302)]
		[return: MarshalAs(UnmanagedType.VariantBool)]
		bool ApplyTransformSettings
		{
			[DispId(10017302)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(10017302)]
			set;
		}
	}
}
