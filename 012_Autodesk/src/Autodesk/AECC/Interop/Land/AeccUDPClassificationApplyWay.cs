/*
 * Enumerates three ways a user-defined property classification can be applied: none, all, or a
 * custom choice. The explicit values 0, 1 and 2 are what cross COM, so they must stay fixed.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [Guid("E932052D-0084-4186-8DF9-3D5372B7DC57")]
    [TypeIdentifier("E932008F-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPClassificationApplyWay")]
    public enum AeccUDPClassificationApplyWay
    {
        aeccUDPClassificationApplyNone = 0,
        aeccUDPClassificationApplyAll = 1,
        aeccUDPClassificationApplyCustom = 2
    }
}
