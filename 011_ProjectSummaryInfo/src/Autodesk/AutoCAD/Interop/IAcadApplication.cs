/*
 * Declares the AutoCAD application's COM interface, embedded as a type-equivalent declaration.
 * Callers reach the active document and create extension objects through it.
 */
#pragma warning disable 1591

namespace Autodesk.AutoCAD.Interop
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The interface IAcadApplication.
    /// </summary>
    [Guid("52EE1CD2-A793-4DEC-9DF9-71CE75881F05")]
    [TypeIdentifier]
    [ComImport]
    public interface IAcadApplication
    {
        AcadDocument ActiveDocument
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(5)]
            get;
            [DispId(5)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// Passes the ProgID as a BSTR and gets back a late-bound IDispatch object, which callers
        /// must cast.
        /// </summary>
        [DispId(20)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetInterfaceObject([In, MarshalAs(UnmanagedType.BStr)] string ProgID);
    }
}
