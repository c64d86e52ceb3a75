#pragma warning disable 1591

namespace Autodesk.AutoCAD.Interop
{
    using System;
    using System.Runtime.InteropServices;
    using Autodesk.AutoCAD.Interop.Common;

    #region AcadDocument CoClass interface

    /// <summary>
    /// The IAcadDocument coclass interface.
    /// This is the default interface of the AcadDocument coclass.
    /// </summary>
    [Guid("C5F0E321-B751-49D5-BAAC-DDC2FA67C6D8")]
    [TypeIdentifier]
    [ComImport]
    public interface IAcadDocument : IAcadDatabase
    {
        AcadDatabase Database
        {
            [DispId(67)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    #endregion

}
