/*
 * Declares the COM interface of a parcel entity. It has an editable description, name, number and
 * area label style, plus read-only statistics, loops and style name, and it can read and write
 * user-defined property values. Style is split into get_Style and set_Style methods because the
 * getter returns a typed interface while the setter takes a VARIANT.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
	[Guid("E93202AA-0084-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[TypeIdentifier]
	public interface IAeccParcel : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		[DispId(65536)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Description
		{
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[DispId(65536)]
			set;
		}

		[DispId(10000051)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string Name
		{
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[DispId(10000051)]
			set;
		}

		[DispId(10050001)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelStatistics Statistics
		{
			get;
		}

		/// <summary>
		/// Both accessors share DispId 10050002 and are marked SpecialName so COM treats them as
		/// one property. From C#, call them as methods.
		/// </summary>
		[SpecialName]
		[DispId(10050002)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelStyle get_Style();

		[SpecialName]
		[DispId(10050002)]
		void set_Style([In][MarshalAs(UnmanagedType.Struct)] object pVal);

		[DispId(10050003)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccLabelStyle AreaLabelStyle
		{
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.Interface)]
			[DispId(10050003)]
			set;
		}

		[DispId(10050004)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelLoops ParcelLoops
		{
			get;
		}

		[DispId(10050006)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string StyleName
		{
			get;
		}

		/// <summary>
		/// Number is a plain int, so no MarshalAs is needed for either accessor.
		/// </summary>
		[DispId(10050009)]
		int Number
		{
			get;
			[param: In]
			[DispId(10050009)]
			set;
		}

        /// <summary>
        /// The property argument and the result both cross as VARIANTs, so callers must cast the
        /// result to the type that property holds.
        /// </summary>
        [DispId(10050011)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetUserDefinedPropertyValue([In][MarshalAs(UnmanagedType.Struct)] object userDefinedProperty);

        /// <summary>
        /// Both the property and newValue are marshalled as VARIANTs.
        /// </summary>
        [DispId(10050012)]
        void SetUserDefinedPropertyValue([In][MarshalAs(UnmanagedType.Struct)] object userDefinedProperty,
                                         [In][MarshalAs(UnmanagedType.Struct)] object newValue);
    }
}
