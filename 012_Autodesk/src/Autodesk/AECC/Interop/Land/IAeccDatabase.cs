/*
 * Declares the COM database interface for the land module. Callers use it to reach surface styles,
 * parcel label styles, parcel styles, points, sites, settings and the parcel user-defined property
 * classifications. Each member is a read-only getter that returns a COM interface.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E932003A-0084-4186-8DF9-3D5372B7DC57")]
    [TypeIdentifier]
    [ComImport]
    public interface IAeccDatabase : Autodesk.AEC.Interop.Base.IAecBaseDatabase, IAecDatabase, IAcadDatabase
    {
        /// <summary>
        /// Each DispId is the identifier that calls through IDispatch use, so it must equal the
        /// number the COM server publishes for that property.
        /// </summary>
        [DispId(10000601)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccSurfaceStyles SurfaceStyles
        {
            get;
        }

        [DispId(10000611)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccParcelLabelStyles ParcelLabelStyles
        {
            get;
        }

        [DispId(10000616)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccParcelStyles ParcelStyles
        {
            get;
        }

        [DispId(10000621)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccPoints Points
        {
            get;
        }

        [DispId(10000627)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccSites Sites
        {
            get;
        }

        [DispId(10000634)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccSettingsRoot Settings
        {
            get;
        }

        /// <summary>
        /// Returns the classifications that group the user-defined properties of parcels; each
        /// classification then lists its properties.
        /// </summary>
        [DispId(10000649)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AeccUserDefinedPropertyClassifications ParcelUserDefinedPropertyClassifications
        {
            get;
        }
    }
}
