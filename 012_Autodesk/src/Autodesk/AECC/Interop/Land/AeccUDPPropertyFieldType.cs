/*
 * Enumerates the field types a user-defined property can hold, from angles and areas to stations,
 * strings and volumes.
 */
using System;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Land
{
    [TypeIdentifier("E932008F-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPPropertyFieldType")]
    [Guid("E932052C-0084-4186-8DF9-3D5372B7DC57")]
    public enum AeccUDPPropertyFieldType
    {
        /// <summary>
        /// No member sets a value, so the first is 0 and each later one adds 1: Boolean is 3,
        /// Integer 12, String 17 and Volume 18. Inserting or reordering members would shift every
        /// later value and break the match with COM.
        /// </summary>
        aeccUDPPropertyFieldTypeAngle,
        aeccUDPPropertyFieldTypeArea,
        aeccUDPPropertyFieldTypeAzimuth,
        aeccUDPPropertyFieldTypeBoolean,
        aeccUDPPropertyFieldTypeCoordinate,
        aeccUDPPropertyFieldTypeDimension,
        aeccUDPPropertyFieldTypeDirection,
        aeccUDPPropertyFieldTypeDistance,
        aeccUDPPropertyFieldTypeDouble,
        aeccUDPPropertyFieldTypeElevation,
        aeccUDPPropertyFieldTypeEnumeration,
        aeccUDPPropertyFieldTypeGradeSlope,
        aeccUDPPropertyFieldTypeInteger,
        aeccUDPPropertyFieldTypeLatitude,
        aeccUDPPropertyFieldTypeLongitude,
        aeccUDPPropertyFieldTypePercent,
        aeccUDPPropertyFieldTypeStation,
        aeccUDPPropertyFieldTypeString,
        aeccUDPPropertyFieldTypeVolume
    }
}
