/*
 * Declares a COM classification of user-defined properties with a read-only name and the
 * properties it groups.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E9320526-0084-4186-8DF9-3D5372B7DC57")]
    [ComImport]
    [TypeIdentifier]
    public interface IAeccUserDefinedPropertyClassification
    {
        /// <summary>
        /// Returns the collection whose default Item method takes a VARIANT index and returns one
        /// property in this classification.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10061501)]
        AeccUserDefinedProperties UserDefinedProperties
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(10061501)]
            get;
        }

        [DispId(10061502)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(10061502)]
            get;
        }
    }
}
