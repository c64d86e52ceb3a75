/*
 * Declares the COM interfaces and enums used to read land data from the host drawing database:
 * sites, parcels, parcel boundary segments, coordinate-system settings and user-defined property
 * classifications. Each type carries a GUID and TypeIdentifier, so the runtime treats it as the
 * same type as the host's own. Each member is an InternalCall stub whose implementation the
 * runtime supplies as a COM call. A caller starts at IAeccDatabase.Sites and moves to a site's
 * parcels or parcel segments. From there it reaches segment elements, which are lines or curves
 * with end coordinates. To read a parcel's property values, it passes objects taken from a
 * classification's UserDefinedProperties to IAeccParcel.GetUserDefinedPropertyValue.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections;
using Autodesk.AEC.Interop.Base;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AECC.Interop.Land
{
	/// <summary>
	/// The values are implicit: None is 0, All is 1 and Custom is 2. Only these integers cross the
	/// COM boundary, so the members must keep this order.
	/// </summary>
	[TypeIdentifier("E932008F-0088-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPClassificationApplyWay")]
	[Guid("E932052D-0088-4186-8DF9-3D5372B7DC57")]
	public enum AeccUDPClassificationApplyWay
	{
		aeccUDPClassificationApplyNone,
		aeccUDPClassificationApplyAll,
		aeccUDPClassificationApplyCustom
	}

	/// <summary>
	/// The values run from Angle at 0 to Volume at 18 in declaration order, so Integer is 12 and
	/// String is 17. Inserting or reordering a member would change the integers that the COM side
	/// reads.
	/// </summary>
	[Guid("E932052C-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier("E932008F-0088-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Land.AeccUDPPropertyFieldType")]
	public enum AeccUDPPropertyFieldType
	{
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

	/// <summary>
	/// Extends the database with the land collections and settings. Each getter is reached by its
	/// DispId and returns its object marshaled as a COM interface pointer.
	/// </summary>
	[TypeIdentifier]
	[Guid("E932003A-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccDatabase : IAecBaseDatabase, IAecDatabase, IAcadDatabase
	{
		/// <summary>
		/// The member order of a ComImport interface fixes its vtable slots, so reordering or
		/// dropping a member here would make calls land on the wrong slot.
		/// </summary>
		[DispId(10000601)]
		AeccSurfaceStyles SurfaceStyles
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10000611)]
		AeccParcelLabelStyles ParcelLabelStyles
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10000616)]
		AeccParcelStyles ParcelStyles
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10000621)]
		AeccPoints Points
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10000627)]
		AeccSites Sites
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10000634)]
		AeccSettingsRoot Settings
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
		}

		/// <summary>
		/// This getter is the root of the parcel property tree: classifications hold properties,
		/// and a property object is then passed to IAeccParcel.GetUserDefinedPropertyValue.
		/// </summary>
		[DispId(10000649)]
		AeccUserDefinedPropertyClassifications ParcelUserDefinedPropertyClassifications
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Label-style collection. The DispId(0) indexer is the COM default member, and its index is
	/// marshaled as a VARIANT, so the COM side decides which key types it accepts.
	/// </summary>
	[Guid("E9320073-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccLabelStyles : IEnumerable
	{
		[DispId(10009851)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(0)]
		AeccLabelStyle this[
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object Index]
		{
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Parcel entity. Its strings marshal as BSTR, and each read-write member uses one DispId for
	/// both accessors, so late-bound gets and sets reach the same property.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202AA-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcel : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		string Description
		{
			[DispId(65536)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(65536)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}

		[DispId(10000051)]
		string Name
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(10000051)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}

		[DispId(10050001)]
		AeccParcelStatistics Statistics
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// A read-only name, kept separate from Style, which returns the style object itself.
		/// </summary>
		[DispId(10050006)]
		string StyleName
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// Style is split into two methods because the getter returns AeccParcelStyle while the
		/// setter takes a VARIANT object, and one C# property cannot have both types. SpecialName
		/// and the shared DispId 10050002 keep the pair a single COM property.
		/// </summary>
		[SpecialName]
		[DispId(10050002)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelStyle get_Style();

		[SpecialName]
		[DispId(10050002)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_Style(
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object pVal);

		/// <summary>
		/// Unlike Style, both accessors here use the interface type, so the setter needs a
		/// label-style object rather than an arbitrary VARIANT.
		/// </summary>
		AeccLabelStyle AreaLabelStyle
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(10050003)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(10050003)]
			[param: In]
			[param: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}

		AeccParcelLoops ParcelLoops
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(10050004)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		/// <summary>
		/// A read-write integer, with both accessors on DispId 10050009.
		/// </summary>
		[DispId(10050009)]
		int Number
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(10050009)]
			[param: In]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}

		/// <summary>
		/// The value comes back as a VARIANT, so the .NET caller gets a boxed object whose runtime
		/// type depends on the property and must convert it itself.
		/// </summary>
		[DispId(10050011)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object GetUserDefinedPropertyValue(
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object userDefinedProperty);

		/// <summary>
		/// Both arguments go out as VARIANTs, so nothing on the .NET side checks that newValue
		/// matches the property's field type.
		/// </summary>
		[DispId(10050012)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetUserDefinedPropertyValue(
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object userDefinedProperty,
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object newValue);
	}

	/// <summary>
	/// Ordered elements of one parcel loop. Unlike most collections here, its indexer takes a plain
	/// int instead of a VARIANT.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202A8-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelLoop : IEnumerable
	{
		[DispId(0)]
		AeccParcelSegmentElement this[
			[In]
			int nIndex]
		{
			[DispId(0)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Together with the int indexer, Count allows a simple index loop over the elements.
		/// </summary>
		[DispId(10057400)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// A segment entity that is also a collection of its elements. Item is the default member
	/// through both DispId(0) and DefaultMember, and Count bounds an index loop.
	/// </summary>
	[Guid("E93202A1-0088-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccParcelSegment : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject, IEnumerable
	{
		/// <summary>
		/// The new modifier hides the inherited Handle, so this interface declares its own BSTR
		/// getter at DispId 1024.
		/// </summary>
		new string Handle
		{
			[DispId(1024)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AeccParcelSegmentElement Item(
			[In]
			int Index);

		[DispId(10049101)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		/// <summary>
		/// The labels collection declares only Count and no indexer.
		/// </summary>
		[DispId(10049102)]
		AeccParcelSegmentLabels SegmentLabels
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Curved element. It uses the same DispIds as the line variant for StartX through EndY, plus
	/// Bulge, so coordinate-reading code can treat both alike and test for this interface to get
	/// the extra value.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202A6-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelSegmentCurve : IAeccParcelSegmentElement
	{
		[DispId(10048901)]
		double StartX
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048902)]
		double StartY
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048903)]
		double EndX
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048904)]
		double EndY
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10049801)]
		double Bulge
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Common base of the line and curve elements. ParcelSegment returns an AeccParcelSegment,
	/// which gives a path from an element back to a segment object.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202A0-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelSegmentElement
	{
		[DispId(10048906)]
		AeccParcelSegment ParcelSegment
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Only Count is declared, so labels can be enumerated through IEnumerable but not fetched by
	/// index through this interface.
	/// </summary>
	[TypeIdentifier]
	[Guid("E9320483-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	[DefaultMember("Item")]
	public interface IAeccParcelSegmentLabels : IEnumerable
	{
		[DispId(10059801)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Straight element with start and end X and Y as doubles. No Z is exposed, so coordinates read
	/// through this interface are plan-only.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202A5-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelSegmentLine : IAeccParcelSegmentElement
	{
		[DispId(10048901)]
		double StartX
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048902)]
		double StartY
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048903)]
		double EndX
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10048904)]
		double EndY
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Segment collection indexed by int through Item, which is the DispId(0) default member.
	/// </summary>
	[Guid("E93202A7-0088-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccParcelSegments : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		AeccParcelSegment Item(
			[In]
			int Index);

		[DispId(10049906)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Same shape as IAeccLabelStyles: a Count plus a default indexer that takes a VARIANT and
	/// returns parcel styles.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202AD-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcelStyles : IEnumerable
	{
		[DispId(10002401)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(0)]
		AeccParcelStyle this[
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object Index]
		{
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Parcel collection. Item takes a VARIANT index, and Properties exposes collection-wide data
	/// under its own DispId.
	/// </summary>
	[TypeIdentifier]
	[DefaultMember("Item")]
	[Guid("E93202AB-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccParcels : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		AeccParcel Item(
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object Index);

		[DispId(10050101)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		/// <summary>
		/// Returned as an interface pointer, separate from the individual parcels.
		/// </summary>
		[DispId(10050102)]
		AeccParcelsProperties Properties
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// Point entity that declares only Description, a read-write BSTR on DispId 65536, the same ID
	/// IAeccParcel uses for its Description.
	/// </summary>
	[TypeIdentifier]
	[Guid("E93202AE-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccPoint : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		string Description
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(65536)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(65536)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}
	}

	/// <summary>
	/// Holds the coordinate-system code as a read-write BSTR. It is reached through the
	/// CoordinateSystem property of the unit-zone settings.
	/// </summary>
	[Guid("E9320324-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSettingsCoordinateSystem
	{
		string CSCode
		{
			[DispId(10017101)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(10017101)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}
	}

	/// <summary>
	/// Drawing settings that branch into unit-zone settings and transformation settings, each
	/// returned as an interface pointer.
	/// </summary>
	[TypeIdentifier]
	[Guid("E9320340-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccSettingsDrawing
	{
		[DispId(10018901)]
		AeccSettingsUnitZone UnitZoneSettings
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10018902)]
		AeccSettingsTransformation TransformationSettings
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// A single read-write flag. Without a MarshalAs attribute, the bool uses COM's default
	/// VARIANT_BOOL marshaling.
	/// </summary>
	[Guid("E9320326-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSettingsTransformation
	{
		bool ApplyTransformSettings
		{
			[DispId(10017302)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[DispId(10017302)]
			[param: In]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}
	}

	/// <summary>
	/// Unit and zone settings, exposing only the coordinate-system object.
	/// </summary>
	[Guid("E9320325-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSettingsUnitZone
	{
		[DispId(10017206)]
		AeccSettingsCoordinateSystem CoordinateSystem
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Site entity. Its Name hides the inherited one with new but keeps DispId 10000051, the same
	/// ID that IAeccParcel uses for Name.
	/// </summary>
	[Guid("E9320364-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[ComImport]
	public interface IAeccSite : IAeccEntity, IAecEntity, IAcadEntity, IAcadObject
	{
		new string Name
		{
			[DispId(10000051)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(10000051)]
			set;
		}

		/// <summary>
		/// Parcels and ParcelSegments are the site's two entry points into the parcel data.
		/// </summary>
		[DispId(10050201)]
		AeccParcels Parcels
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(10050202)]
		AeccParcelSegments ParcelSegments
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Site collection. Item takes a VARIANT index and is the default member, and Count bounds an
	/// index loop.
	/// </summary>
	[TypeIdentifier]
	[Guid("E9320365-0088-4186-8DF9-3D5372B7DC57")]
	[DefaultMember("Item")]
	[ComImport]
	public interface IAeccSites : IEnumerable
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		AeccSite Item(
			[MarshalAs(UnmanagedType.Struct)]
			[In]
			object Index);

		[DispId(10050301)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}

	/// <summary>
	/// The properties of one classification, fetched through a VARIANT-indexed Item default member.
	/// </summary>
	[Guid("E9320525-0088-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier]
	[DefaultMember("Item")]
	[ComImport]
	public interface IAeccUserDefinedProperties : IEnumerable
	{
		[DispId(10061601)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		AeccUserDefinedProperty Item(
			[In]
			[MarshalAs(UnmanagedType.Struct)]
			object Index);
	}

	/// <summary>
	/// Name is read-only, while Description and PropertyFieldType can be set.
	/// </summary>
	[TypeIdentifier]
	[Guid("E9320524-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccUserDefinedProperty
	{
		[DispId(10061701)]
		string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		string Description
		{
			[DispId(10061702)]
			[return: MarshalAs(UnmanagedType.BStr)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			[DispId(10061702)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			set;
		}

		/// <summary>
		/// Travels as an int that maps onto AeccUDPPropertyFieldType, so 17 means String and 12
		/// means Integer.
		/// </summary>
		[DispId(10061703)]
		AeccUDPPropertyFieldType PropertyFieldType
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
			[param: In]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(10061703)]
			set;
		}
	}

	/// <summary>
	/// Named group of user-defined properties. Its Name is read-only, and UserDefinedProperties
	/// returns the properties in the group.
	/// </summary>
	[TypeIdentifier]
	[Guid("E9320526-0088-4186-8DF9-3D5372B7DC57")]
	[ComImport]
	public interface IAeccUserDefinedPropertyClassification
	{
		[DispId(10061501)]
		AeccUserDefinedProperties UserDefinedProperties
		{
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}

		[DispId(10061502)]
		string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(10061502)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			get;
		}
	}
}
