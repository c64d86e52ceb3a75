/*
 * Declares the COM interfaces and enums that managed code uses to reach land data in an open
 * drawing. The database hands out style collections, points, sites and settings, and a site yields
 * its parcels and parcel segments. A segment's elements are lines or curves, and each element
 * points back to its segment. Custom per-parcel data flows from a classification's property list
 * into the parcel's Get/SetUserDefinedPropertyValue calls. Each interface is bound by its Guid and
 * each member carries a DispId for dispatch; calls on these interfaces also go by declared member
 * order, so members should not be reordered.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Autodesk.AEC.Interop.Base;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AECC.Interop.Land
{
/// <summary>
/// Chooses how a user-defined property classification is applied: to none, to all, or to a custom
/// selection. The explicit values 0, 1 and 2 are what cross the COM boundary, so they must not be
/// renumbered.
/// </summary>
[Guid("E932052D-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E932008F-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPClassificationApplyWay")]
public enum AeccUDPClassificationApplyWay
{
	aeccUDPClassificationApplyNone = 0,
	aeccUDPClassificationApplyAll = 1,
	aeccUDPClassificationApplyCustom = 2
}
/// <summary>
/// Entry point for land data in one drawing. It extends the base and drawing database interfaces
/// and adds getters for styles, points, sites, settings and the parcel property classifications.
/// </summary>
[Guid("E932003A-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccDatabase : IAecBaseDatabase, IAecDatabase, IAcadDatabase
{
    AeccSurfaceStyles SurfaceStyles
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000601)]
        get;
    }

    AeccParcelLabelStyles ParcelLabelStyles
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000611)]
        get;
    }

    AeccParcelStyles ParcelStyles
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000616)]
        get;
    }

    AeccPoints Points
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000621)]
        get;
    }

    AeccSites Sites
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000627)]
        get;
    }

    AeccSettingsRoot Settings
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000634)]
        get;
    }

    AeccUserDefinedPropertyClassifications ParcelUserDefinedPropertyClassifications
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10000649)]
        get;
    }
}
[Guid("E9320073-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccLabelStyles : IEnumerable
{
    int Count
    {
        [DispId(10009851)]
        get;
    }

    /// <summary>
    /// Default member (DispId 0). Its key is marshalled as a VARIANT object, so one indexer serves
    /// whatever key type the host accepts.
    /// </summary>
    [DispId(0)]
    AeccLabelStyle this[[MarshalAs(UnmanagedType.Struct)][In] object Index]
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        get;
    }
}
[Guid("E93202AA-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcel : IAeccEntity
{
    /// <summary>
    /// Shares DispId 65536 with IAeccPoint.Description, so a late-bound caller can read or write
    /// the description of either entity through the same id.
    /// </summary>
    string Description
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(65536)]
        get;
        [DispId(65536)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    string Name
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10000051)]
        get;
        [DispId(10000051)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    AeccParcelStatistics Statistics
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050001)]
        get;
    }

    /// <summary>
    /// Read-only text form of the style; changing the style goes through set_Style below.
    /// </summary>
    string StyleName
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10050006)]
        get;
    }

    /// <summary>
    /// Style is split into explicit accessor methods sharing DispId 10050002. The getter returns an
    /// AeccParcelStyle interface while the setter takes a VARIANT object, and a single C# property
    /// cannot declare that pair; SpecialName keeps both marked as accessors.
    /// </summary>
    [DispId(10050002)]
    [return: MarshalAs(UnmanagedType.Interface)]
    [SpecialName]
    AeccParcelStyle get_Style();

    [DispId(10050002)]
    [SpecialName]
    void set_Style([In][MarshalAs(UnmanagedType.Struct)] object pVal);

    /// <summary>
    /// Unlike Style, the area label style is an ordinary property whose setter takes the
    /// AeccLabelStyle interface directly.
    /// </summary>
    AeccLabelStyle AreaLabelStyle
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050003)]
        get;
        [DispId(10050003)]
        [param: In]
        [param: MarshalAs(UnmanagedType.Interface)]
        set;
    }

    AeccParcelLoops ParcelLoops
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050004)]
        get;
    }

    int Number
    {
        [DispId(10050009)]
        get;
        [DispId(10050009)]
        [param: In]
        set;
    }

    /// <summary>
    /// Reads one custom value on this parcel. The key and the result both travel as VARIANTs, so
    /// the caller must cast the returned object itself.
    /// </summary>
    [return: MarshalAs(UnmanagedType.Struct)]
    [DispId(10050011)]
    object GetUserDefinedPropertyValue([In][MarshalAs(UnmanagedType.Struct)] object userDefinedProperty);

    /// <summary>
    /// Writes one custom value, passing the key the same way as GetUserDefinedPropertyValue.
    /// Because the new value is a VARIANT, the compiler does not check it against the property's
    /// field type.
    /// </summary>
    [DispId(10050012)]
    void SetUserDefinedPropertyValue([In][MarshalAs(UnmanagedType.Struct)] object userDefinedProperty, [In][MarshalAs(UnmanagedType.Struct)] object newValue);
}
/// <summary>
/// Parcels of one site. DefaultMember("Item") pairs with Item's DispId 0, so late-bound callers can
/// index the collection directly.
/// </summary>
[Guid("E93202AB-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[DefaultMember("Item")]
[TypeIdentifier]
public interface IAeccParcels : IEnumerable
{
    [return: MarshalAs(UnmanagedType.Interface)]
    [DispId(0)]
    AeccParcel Item([MarshalAs(UnmanagedType.Struct)][In] object Index);

    int Count
    {
        [DispId(10050101)]
        get;
    }

    AeccParcelsProperties Properties
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050102)]
        get;
    }
}
[Guid("E93202A8-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcelLoop : IEnumerable
{
    AeccParcelSegmentElement this[[In] int nIndex]
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        get;
    }

    int Count
    {
        [DispId(10057400)]
        get;
    }
}
/// <summary>
/// A parcel segment is both an entity and an enumerable list of its elements. Item and Count index
/// that list, and Handle identifies the segment's drawing object as text.
/// </summary>
[Guid("E93202A1-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[DefaultMember("Item")]
[TypeIdentifier]
public interface IAeccParcelSegment : IAeccEntity, IEnumerable
{
    string Handle
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1024)]
        get;
    }

    [return: MarshalAs(UnmanagedType.Interface)]
    [DispId(0)]
    AeccParcelSegmentElement Item([In] int Index);

    int Count
    {
        [DispId(10049101)]
        get;
    }

    AeccParcelSegmentLabels SegmentLabels
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10049102)]
        get;
    }
}
/// <summary>
/// Straight segment element that exposes only the X and Y of its endpoints, with no elevation.
/// </summary>
[Guid("E93202A5-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcelSegmentLine : IAeccParcelSegmentElement
{
    double StartX
    {
        [DispId(10048901)]
        get;
    }

    double StartY
    {
        [DispId(10048902)]
        get;
    }

    double EndX
    {
        [DispId(10048903)]
        get;
    }

    double EndY
    {
        [DispId(10048904)]
        get;
    }
}
/// <summary>
/// Arc segment element. Its four endpoint getters use the same DispIds as IAeccParcelSegmentLine,
/// so late-bound code can read endpoints without knowing which kind it holds; only Bulge differs.
/// </summary>
[Guid("E93202A6-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcelSegmentCurve : IAeccParcelSegmentElement
{
    double StartX
    {
        [DispId(10048901)]
        get;
    }

    double StartY
    {
        [DispId(10048902)]
        get;
    }

    double EndX
    {
        [DispId(10048903)]
        get;
    }

    double EndY
    {
        [DispId(10048904)]
        get;
    }

    double Bulge
    {
        [DispId(10049801)]
        get;
    }
}
/// <summary>
/// Data type of a user-defined property, with explicit values from 0 to 18. A property's type is
/// read and set through IAeccUserDefinedProperty.PropertyFieldType.
/// </summary>
[Guid("E932052C-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E932008F-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPPropertyFieldType")]
public enum AeccUDPPropertyFieldType
{
	aeccUDPPropertyFieldTypeAngle = 0,
	aeccUDPPropertyFieldTypeArea = 1,
	aeccUDPPropertyFieldTypeAzimuth = 2,
	aeccUDPPropertyFieldTypeBoolean = 3,
	aeccUDPPropertyFieldTypeCoordinate = 4,
	aeccUDPPropertyFieldTypeDimension = 5,
	aeccUDPPropertyFieldTypeDirection = 6,
	aeccUDPPropertyFieldTypeDistance = 7,
	aeccUDPPropertyFieldTypeDouble = 8,
	aeccUDPPropertyFieldTypeElevation = 9,
	aeccUDPPropertyFieldTypeEnumeration = 10,
	aeccUDPPropertyFieldTypeGradeSlope = 11,
	aeccUDPPropertyFieldTypeInteger = 12,
	aeccUDPPropertyFieldTypeLatitude = 13,
	aeccUDPPropertyFieldTypeLongitude = 14,
	aeccUDPPropertyFieldTypePercent = 15,
	aeccUDPPropertyFieldTypeStation = 16,
	aeccUDPPropertyFieldTypeString = 17,
	aeccUDPPropertyFieldTypeVolume = 18
}
/// <summary>
/// Segments of a site. Unlike the site and parcel collections, Item here takes a plain int, so a
/// segment cannot be looked up by a VARIANT key.
/// </summary>
[Guid("E93202A7-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[DefaultMember("Item")]
[TypeIdentifier]
public interface IAeccParcelSegments : IEnumerable
{
    [return: MarshalAs(UnmanagedType.Interface)]
    [DispId(0)]
    AeccParcelSegment Item([In] int Index);

    int Count
    {
        [DispId(10049906)]
        get;
    }
}
[Guid("E93202AD-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcelStyles : IEnumerable
{
    int Count
    {
        [DispId(10002401)]
        get;
    }

    [DispId(0)]
    AeccParcelStyle this[[MarshalAs(UnmanagedType.Struct)][In] object Index]
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        get;
    }
}
[Guid("E93202AE-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccPoint : IAeccEntity
{
    string Description
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(65536)]
        get;
        [DispId(65536)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }
}
/// <summary>
/// A named site; its Parcels and ParcelSegments getters lead from the site to its parcels and their
/// segments.
/// </summary>
[Guid("E9320364-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccSite : IAeccEntity
{
    string Name
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10000051)]
        get;
        [DispId(10000051)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    AeccParcels Parcels
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050201)]
        get;
    }

    AeccParcelSegments ParcelSegments
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10050202)]
        get;
    }
}
/// <summary>
/// Sites of the drawing, reached from IAeccDatabase.Sites. Item takes a VARIANT key and doubles as
/// the default indexer.
/// </summary>
[Guid("E9320365-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
[DefaultMember("Item")]
public interface IAeccSites : IEnumerable
{
    [return: MarshalAs(UnmanagedType.Interface)]
    [DispId(0)]
    AeccSite Item([MarshalAs(UnmanagedType.Struct)][In] object Index);

    int Count
    {
        [DispId(10050301)]
        get;
    }
}
/// <summary>
/// Properties listed under one classification, with Count and a VARIANT-keyed Item as the default
/// member.
/// </summary>
[Guid("E9320525-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[DefaultMember("Item")]
[TypeIdentifier]
public interface IAeccUserDefinedProperties : IEnumerable
{
    int Count
    {
        [DispId(10061601)]
        get;
    }

    [return: MarshalAs(UnmanagedType.Interface)]
    [DispId(0)]
    AeccUserDefinedProperty Item([MarshalAs(UnmanagedType.Struct)][In] object Index);
}
/// <summary>
/// Definition of one custom property. Name has only a getter here, while Description and
/// PropertyFieldType are writable.
/// </summary>
[Guid("E9320524-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccUserDefinedProperty
{
    string Name
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10061701)]
        get;
    }

    string Description
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10061702)]
        get;
        [DispId(10061702)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    AeccUDPPropertyFieldType PropertyFieldType
    {
        [DispId(10061703)]
        get;
        [DispId(10061703)]
        [param: In]
        set;
    }
}
/// <summary>
/// Named group of user-defined properties. Both getters are read-only, so the group can be browsed
/// but not renamed through this interface.
/// </summary>
[Guid("E9320526-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccUserDefinedPropertyClassification
{
    AeccUserDefinedProperties UserDefinedProperties
    {
        [DispId(10061501)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get;
    }

    string Name
    {
        [DispId(10061502)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get;
    }
}
/// <summary>
/// Drawing-level settings. UnitZoneSettings leads on to the coordinate system, and
/// TransformationSettings holds the apply-transform switch.
/// </summary>
[Guid("E9320340-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccSettingsDrawing
{
    AeccSettingsUnitZone UnitZoneSettings
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10018901)]
        get;
    }

    AeccSettingsTransformation TransformationSettings
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10018902)]
        get;
    }
}
[Guid("E9320325-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccSettingsUnitZone
{
    AeccSettingsCoordinateSystem CoordinateSystem
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10017206)]
        get;
    }
}
/// <summary>
/// The coordinate system is read and changed only as a code string, which the host interprets.
/// </summary>
[Guid("E9320324-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccSettingsCoordinateSystem
{
    string CSCode
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(10017101)]
        get;
        [DispId(10017101)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }
}
[Guid("E9320326-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccSettingsTransformation
{
    bool ApplyTransformSettings
    {
        [DispId(10017302)]
        get;
        [DispId(10017302)]
        [param: In]
        set;
    }
}
/// <summary>
/// Common base of line and curve elements. ParcelSegment leads from an element back to its segment,
/// the reverse of IAeccParcelSegment.Item.
/// </summary>
[Guid("E93202A0-0082-4186-8DF9-3D5372B7DC57")]
[ComImport]
[TypeIdentifier]
public interface IAeccParcelSegmentElement
{
    AeccParcelSegment ParcelSegment
    {
        [DispId(10048906)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get;
    }
}
/// <summary>
/// Labels of one parcel segment, reached through IAeccParcelSegment.SegmentLabels; only the count
/// and enumeration are available.
/// </summary>
[ComImport]
[Guid("E9320483-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier]
[DefaultMember("Item")]
public interface IAeccParcelSegmentLabels : IEnumerable
{
    int Count
    {
        [DispId(10059801)]
        get;
    }
}

}
