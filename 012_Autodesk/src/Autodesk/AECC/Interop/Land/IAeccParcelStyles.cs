/*
 * Declares a COM collection of parcel styles with a count and a default indexer under DispId 0.
 * The indexer's index is marshalled as a VARIANT, the same as in the label style collection.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E93202AD-0084-4186-8DF9-3D5372B7DC57")]
    [TypeIdentifier]
    [ComImport]
    public interface IAeccParcelStyles : IEnumerable
    {
        [DispId(10002401)]
        int Count
        {
            get;
        }

        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccParcelStyle this[[In][MarshalAs(UnmanagedType.Struct)] object Index]
        {
            get;
        }
    }
}
