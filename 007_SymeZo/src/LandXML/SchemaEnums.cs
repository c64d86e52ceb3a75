// LandXML 1.2 simple types (enumerations) used by the library's elements; XmlEnum gives the schema's
// value where it differs from the member name.
namespace SymeZo.LandXML
{
    using System.Xml.Serialization;

    /// <summary>
    /// A property of one of these enum types that lacks a Specified flag defaults to the first
    /// member, which is then always written. stateType is used only with such a flag, so an unset
    /// state is left out.
    /// </summary>
    public enum stateType { abandoned, destroyed, existing, proposed }

    public enum pointGeometryType { point, curve, spiral, linear, crvElem, stringPt }

    public enum angularType
    {
        radians,
        grads,
        /// <summary>
        /// XmlEnum sets the text that is written and read: DD appears as "decimal degrees" and DMS
        /// as "decimal dd.mm.ss", and reading the bare text "DD" would fail.
        /// </summary>
        [XmlEnum("decimal degrees")] DD,
        [XmlEnum("decimal dd.mm.ss")] DMS,
    }

    /// <summary>
    /// meter and METER are separate values. Enum text is matched case-sensitively, so "METER" in a
    /// file maps only to the last member.
    /// </summary>
    public enum elevationType { meter, kilometer, feet, miles, [XmlEnum("METER")] METER }

    public enum metLinear { millimeter, centimeter, meter, kilometer }

    public enum metArea { hectare, squareMeter, squareMillimeter, squareCentimeter }

    public enum metVolume { cubicMeter, liter, hectareMeter }

    /// <summary>
    /// C and K are written as "celsius" and "kelvin".
    /// </summary>
    public enum metTemperature { [XmlEnum("celsius")] C, [XmlEnum("kelvin")] K }

    /// <summary>
    /// Only hPascal is renamed, to "HPA"; the other members are written under their own names.
    /// </summary>
    public enum metPressure { [XmlEnum("HPA")] hPascal, milliBars, mmHG, millimeterHG }

    public enum clockwise { cw, ccw }

    public enum purposeType { normal, check, backsight, control, traverse, sideshot }

    public enum sideofRoadType { right, left, both }

    public enum survPntType { monument, control, sideshot }

    /// <summary>
    /// The @ lets keywords such as void, new and fixed serve as member names; the written value has
    /// no @, as in "void".
    /// </summary>
    public enum surfBndType { outer, @void, island }

    public enum breakLineType { standard, wall, proximity }

    public enum spiralType { biquadratic, bloss, clothoid, cosine, cubic, sinusoid, revBiquadratic, revBloss, revCosine, revSinusoid, sineHalfWave, biquadraticParabola, cubicParabola, japaneseCubic, radioid, weinerBogen }

    public enum surveyType { computed, observed }

    /// <summary>
    /// Two members map to schema values that contain a space, which C# names cannot hold.
    /// </summary>
    public enum dataFormatType { desc, [XmlEnum("Offset Elevation")] OffsetElevation, [XmlEnum("Slope Distance")] SlopeDistance }

    public enum curbType { barrier, mountable }

    public enum cornerType { commonPrivate, crownAllotment, mark, reference, traverse }

    public enum crashSeverityType { fatal, injury, propertyDamage }

    public enum crashIntersectionRelation { intersection, nonIntersection }

    public enum bridgeProjectType { @new, rehabilitation, replacement }

    public enum xsVolCalcMethodType { averageEndArea, prismoidal }

    public enum zoneCategoryType { median, thruLane, auxiliaryLane, shoulder, curb, sidewalk, bikeLane, ditch, slope }

    public enum zoneHingeType { hinge, @fixed }

    public enum zoneMaterialType { pavement, soil, concrete, gravel }

    public enum zoneVertType { slope, vertical }

    public enum zoneOffsetType { zone, centerline }

    public enum zonePlacementType { template, alignment }

    public enum zoneTransitionType { proportional, linear }

    /// <summary>
    /// IncludeInSchema = false leaves this enum out of schemas exported from these types; its
    /// members carry the names of the two point-list classes.
    /// </summary>
    [XmlType(IncludeInSchema = false)]
    public enum PntListChoiceEnum { PntList2D, PntList3D }
}
