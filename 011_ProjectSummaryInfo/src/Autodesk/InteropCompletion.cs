// Stand-in for the host's API: the COM interop declarations that the project's embedded ones (012, 011/Autodesk)
// name but do not declare. They stay in this project because they extend or return its own interop interfaces.
using System.Collections;

namespace Autodesk.AutoCAD.Interop.Common
{
    /// <summary>
    /// Empty markers at the root of the entity chain; every entity interface below converts
    /// implicitly to IAcadEntity and IAcadObject.
    /// </summary>
    public interface IAcadObject { }
    public interface IAcadEntity : IAcadObject { }
    /// <summary>
    /// AcadDatabase adds nothing to IAcadDatabase, so either name can type the same value. This
    /// pairing of a plain name with an I-prefixed interface runs through the whole file.
    /// </summary>
    public interface IAcadDatabase { }
    public interface AcadDatabase : IAcadDatabase { }
}

namespace Autodesk.AutoCAD.Interop
{
    /// <summary>
    /// AcadDocument adds no member to IAcadDocument.
    /// </summary>
    public interface AcadDocument : IAcadDocument { }
}

namespace Autodesk.AEC.Interop.Base
{
    /// <summary>
    /// IAecEntity extends IAcadEntity, which gives the chain IAeccEntity, IAecEntity, IAcadEntity,
    /// IAcadObject, so a land entity can be passed wherever a base entity is expected.
    /// </summary>
    public interface IAecEntity : Autodesk.AutoCAD.Interop.Common.IAcadEntity { }
    /// <summary>
    /// Databases chain the same way: IAecBaseDatabase, then IAecDatabase, then IAcadDatabase.
    /// </summary>
    public interface IAecDatabase : Autodesk.AutoCAD.Interop.Common.IAcadDatabase { }
    public interface IAecBaseDatabase : IAecDatabase { }
}

namespace Autodesk.AEC.Interop.UIBase
{
    /// <summary>
    /// The document and application interfaces extend their IAcad counterparts, and
    /// IAecBaseApplication reaches IAcadApplication through IAecApplication.
    /// </summary>
    public interface IAecDocument : Autodesk.AutoCAD.Interop.IAcadDocument { }
    public interface IAecApplication : Autodesk.AutoCAD.Interop.IAcadApplication { }
    public interface IAecBaseApplication : IAecApplication { }
}

namespace Autodesk.AECC.Interop.Land
{
    public interface IAeccEntity : Autodesk.AEC.Interop.Base.IAecEntity { }
    /// <summary>
    /// Each plain-named interface here is empty and derives from its I-named one, so it exposes
    /// exactly the same members and converts to it without a cast.
    /// </summary>
    public interface AeccParcel : IAeccParcel { }
    public interface AeccParcels : IAeccParcels { }
    public interface AeccParcelSegment : IAeccParcelSegment { }
    public interface AeccParcelSegments : IAeccParcelSegments { }
    public interface AeccParcelSegmentElement : IAeccParcelSegmentElement { }
    public interface AeccParcelSegmentLabels : IAeccParcelSegmentLabels { }
    public interface AeccParcelLoop : IAeccParcelLoop { }
    public interface AeccParcelStyles : IAeccParcelStyles { }
    public interface AeccLabelStyles : IAeccLabelStyles { }
    public interface AeccSite : IAeccSite { }
    public interface AeccSites : IAeccSites { }
    public interface AeccSettingsCoordinateSystem : IAeccSettingsCoordinateSystem { }
    public interface AeccSettingsTransformation : IAeccSettingsTransformation { }
    public interface AeccSettingsUnitZone : IAeccSettingsUnitZone { }
    public interface AeccSettingsDrawing : IAeccSettingsDrawing { }
    public interface AeccUserDefinedProperties : IAeccUserDefinedProperties { }
    public interface AeccUserDefinedProperty : IAeccUserDefinedProperty { }
    public interface AeccUserDefinedPropertyClassification : IAeccUserDefinedPropertyClassification { }

    /// <summary>
    /// The two style types share this read-only Name.
    /// </summary>
    public interface IAeccStyle { string Name { get; } }
    public interface AeccParcelStyle : IAeccStyle { }
    public interface AeccLabelStyle : IAeccStyle { }

    /// <summary>
    /// Area and Perimeter are read-only doubles, and their units are not fixed here.
    /// </summary>
    public interface IAeccParcelStatistics { double Area { get; } double Perimeter { get; } }
    public interface AeccParcelStatistics : IAeccParcelStatistics { }

    /// <summary>
    /// The collection pairs non-generic IEnumerable with Count and an int indexer. foreach yields
    /// object, so entries need a cast, while the indexer returns AeccParcelLoop directly.
    /// </summary>
    public interface IAeccParcelLoops : IEnumerable { int Count { get; } AeccParcelLoop this[int Index] { get; } }
    public interface AeccParcelLoops : IAeccParcelLoops { }

    /// <summary>
    /// Gives the area label styles of parcels.
    /// </summary>
    public interface IAeccParcelLabelStyles { AeccLabelStyles AreaLabelStyles { get; } }
    public interface AeccParcelLabelStyles : IAeccParcelLabelStyles { }

    /// <summary>
    /// Takes an apply-way value and a classification, and returns nothing.
    /// </summary>
    public interface IAeccParcelsProperties { void SetUserDefinedPropertyClassification(AeccUDPClassificationApplyWay ApplyWay, IAeccUserDefinedPropertyClassification Classification); }
    public interface AeccParcelsProperties : IAeccParcelsProperties { }

    /// <summary>
    /// Location is typed object, so the compiler accepts any argument; the call returns an
    /// AeccPoint.
    /// </summary>
    public interface IAeccPoints : IEnumerable { AeccPoint Add(object Location); }
    public interface AeccPoints : IAeccPoints { }
    public interface AeccPoint : IAeccPoint { }

    public interface IAeccSurfaceStyles : IEnumerable { }
    public interface AeccSurfaceStyles : IAeccSurfaceStyles { }

    /// <summary>
    /// Item is a method with an object index, so it is called as Item(x) rather than with brackets.
    /// </summary>
    public interface IAeccUserDefinedPropertyClassifications : IEnumerable { int Count { get; } AeccUserDefinedPropertyClassification Item(object Index); }
    public interface AeccUserDefinedPropertyClassifications : IAeccUserDefinedPropertyClassifications { }

    /// <summary>
    /// Settings are reached through a chain of read-only properties. For example,
    /// ParcelSettings.AmbientSettings.AreaSettings.Precision.Value gives an int, and
    /// DistanceSettings and Unit follow the same path.
    /// </summary>
    public interface IAeccSettingsRoot { AeccSettingsDrawing DrawingSettings { get; } IAeccSettingsParcel ParcelSettings { get; } }
    public interface IAeccSettingsParcel { IAeccSettingsAmbient AmbientSettings { get; } }
    public interface IAeccSettingsAmbient { IAeccSettingsUnit AreaSettings { get; } IAeccSettingsUnit DistanceSettings { get; } }
    public interface IAeccSettingsUnit { IAeccSettingsValue Unit { get; } IAeccSettingsValue Precision { get; } }
    public interface IAeccSettingsValue { int Value { get; } }
    public interface AeccSettingsRoot : IAeccSettingsRoot { }
}

namespace Autodesk.AECC.Interop.Survey
{
    /// <summary>
    /// Survey objects share these two empty bases, and points and XProperty definitions derive from
    /// them.
    /// </summary>
    public interface IAeccSurveyBaseObject { }
    public interface IAeccSurveyObject : IAeccSurveyBaseObject { }

    public interface AeccSurveyProject : IAeccSurveyProject { }
    public interface AeccSurveyProjects : IAeccSurveyProjects { }
    public interface AeccSurveyProjectSettings : IAeccSurveyProjectSettings { }
    public interface AeccSurveyNetwork : IAeccSurveyNetwork { }
    public interface AeccSurveyNetworks : IAeccSurveyNetworks { }
    public interface AeccSurveyFigurePrefix : IAeccSurveyFigurePrefix { }
    public interface AeccSurveyFigurePrefixDatabase : IAeccSurveyFigurePrefixDatabase { }
    public interface AeccSurveyFigurePrefixDatabases : IAeccSurveyFigurePrefixDatabases { }
    public interface AeccSurveyLandXMLXPropertyDefinitions : IAeccSurveyLandXMLXPropertyDefinitions { }
    public interface AeccSurveyLandXMLXPropertyDefinitionsRoot : IAeccSurveyLandXMLXPropertyDefinitionsRoot { }
    public interface AeccSurveyUserDefinedXPropertyDefinitions : IAeccSurveyUserDefinedXPropertyDefinitions { }
    public interface AeccSurveyUserSettings : IAeccSurveyUserSettings { }
    public interface AeccSurveyFigure : IAeccSurveyFigure { }
    public interface AeccSurveyDirection : IAeccSurveyDirection { }
    public interface AeccSurveyTraverse : IAeccSurveyTraverse { }

    /// <summary>
    /// A definition exposes its XML name, an int type code and a string array, all read-only.
    /// </summary>
    public interface IAeccSurveyXPropertyDefinition : IAeccSurveyBaseObject { string XmlName { get; } int Type { get; } string[] StringArray { get; } }
    public interface AeccSurveyXPropertyDefinition : IAeccSurveyXPropertyDefinition { }

    public interface IAeccSurveyPoint : IAeccSurveyObject { string Name { get; } }
    public interface AeccSurveyPoint : IAeccSurveyPoint { }

    /// <summary>
    /// Figures and figure nodes are counted collections with an int indexer named nIndex, and each
    /// node exposes Point0 as an int.
    /// </summary>
    public interface IAeccSurveyFigures : IEnumerable { int Count { get; } AeccSurveyFigure this[int nIndex] { get; } }
    public interface AeccSurveyFigures : IAeccSurveyFigures { }

    public interface IAeccSurveyFigureNodes : IEnumerable { int Count { get; } AeccSurveyFigureNode this[int nIndex] { get; } }
    public interface IAeccSurveyFigureNode { int Point0 { get; } }
    public interface AeccSurveyFigureNode : IAeccSurveyFigureNode { }
    public interface AeccSurveyFigureNodes : IAeccSurveyFigureNodes { }

    /// <summary>
    /// The control, non-control, direction and setup collections offer only non-generic
    /// enumeration, with no count or indexer.
    /// </summary>
    public interface IAeccSurveyControlPoints : IEnumerable { }
    public interface AeccSurveyControlPoints : IAeccSurveyControlPoints { }

    public interface IAeccSurveyNonControlPoints : IEnumerable { }
    public interface AeccSurveyNonControlPoints : IAeccSurveyNonControlPoints { }

    public interface IAeccSurveyDirections : IEnumerable { }
    public interface AeccSurveyDirections : IAeccSurveyDirections { }

    public interface IAeccSurveySetups : IEnumerable { }
    public interface AeccSurveySetups : IAeccSurveySetups { }

    /// <summary>
    /// Traverses can be enumerated, indexed by int, looked up with FindItem on an object key, or
    /// made with Create from a name, three point numbers and an object holding the station point
    /// numbers.
    /// </summary>
    public interface IAeccSurveyTraverses : IEnumerable { int Count { get; } AeccSurveyTraverse this[int nIndex] { get; } AeccSurveyTraverse FindItem(object varIndex); AeccSurveyTraverse Create(string Name, int InitialStationPointNumber, int InitialBacksightPointNumber, int FinalForesightPointNumber, object StationPointNumbers); }
    public interface AeccSurveyTraverses : IAeccSurveyTraverses { }
}
