/*
 * Declares a COM user-defined property with a read-only name, a read-write description and a
 * read-write field type. The field type crosses COM as the integer value of
 * AeccUDPPropertyFieldType.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E9320524-0084-4186-8DF9-3D5372B7DC57")]
    [ComImport]
    [TypeIdentifier]
    public interface IAeccUserDefinedProperty
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10061701)]
        string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(10061701)]
            get;
        }

        [DispId(10061702)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Description
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(10061702)]
            get;
            [param: MarshalAs(UnmanagedType.BStr)]
            [DispId(10061702)]
            [param: In]
            set;
        }

        /// <summary>
        /// Values follow AeccUDPPropertyFieldType; for example, 12 is Integer and 17 is String.
        /// </summary>
        [DispId(10061703)]
        AeccUDPPropertyFieldType PropertyFieldType
        {
            [DispId(10061703)]
            get;
            [param: In]
            [DispId(10061703)]
            set;
        }
    }
}
