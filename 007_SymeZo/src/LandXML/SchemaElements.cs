// LandXML 1.2 elements that the library's files name as children (element names given by their parents'
// XmlElement attributes); no caller reads or sets their members yet, so they hold none.
namespace SymeZo.LandXML
{
    using System.Xml.Serialization;

    [XmlType(AnonymousType = true)] public class AdministrativeArea : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class AdministrativeDate : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class Annotation : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class ControlChecks : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class DesignCrossSectSurf : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class Equipment : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class GPSPosition : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class GPSSetup : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class GPSVector : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class InstrumentSetup : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class LaserSetup : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class ObservationGroup : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class OffsetVals : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class Personnel : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class PurposeOfSurvey : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class RetWall : LandXmlElementBase { }
    [XmlType(AnonymousType = true)] public class SpeedStation : LandXmlElementBase { }

    /// <summary>Base of the raw observation elements (TestObservation).</summary>
    public class RawObservationType : LandXmlElementBase { }
}
