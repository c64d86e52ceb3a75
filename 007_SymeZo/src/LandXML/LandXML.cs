// LandXML 1.2 elements that the library's own files and the survey translator use: the root, its header
// elements (Application, Units/Metric), points (CgPoints, CgPoint's base PointType, Feature/Property) and
// figures (PlanFeatures, PlanFeature, CoordGeom, Chain). Element and attribute names follow the LandXML 1.2 schema;
// the namespace is given by Utilities.Serializer (LandXmlVersionInfo).
namespace SymeZo.LandXML
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Xml.Serialization;

    /// <summary>Base of every LandXML element; GlobalIndex is a run-time load order, not written.</summary>
    public class LandXmlElementBase : ILandXmlElement
    {
        /// <summary>
        /// Because GlobalIndex is XmlIgnore, it is neither written nor read, so an element fresh
        /// from XmlSerializer has 0 here until code assigns a value.
        /// </summary>
        [XmlIgnore]
        public int GlobalIndex { get; set; }
    }

    /// <summary>
    /// Container types share this helper so that each one filters its children for group elements
    /// in the same way.
    /// </summary>
    public static class GroupContainerElementUtils
    {
        /// <summary>Returns the child items that are group elements themselves.</summary>
        public static IEnumerable<IGroupElement> GetChildGroupElements(IEnumerable<LandXmlElementBase> items)
        {
            // A null item array gives an empty sequence instead of throwing. Only items whose
            // runtime type implements IGroupElement pass; among the classes in this file only
            // CgPoints declares it, so Units and Application entries are dropped.
            return items == null ? Enumerable.Empty<IGroupElement>() : items.OfType<IGroupElement>();
        }
    }

    /// <summary>
    /// As the root, LandXML keeps all its mixed children in one Items array, and the element takes
    /// its name from the class.
    /// </summary>
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.XMLRoot]
    public class LandXML : LandXmlElementBase, IGroupContainerElement
    {
        /// <summary>
        /// Each XmlElement maps one element name to one runtime type. On reading, a CgPoints child
        /// becomes a CgPoints entry; on writing, an entry's runtime type picks the element name.
        /// Entries keep document order, and an entry whose type is not listed here cannot be
        /// written.
        /// </summary>
        [XmlElement("Units", typeof(Units))]
        [XmlElement("CoordinateSystem", typeof(CoordinateSystem))]
        [XmlElement("Application", typeof(Application))]
        [XmlElement("CgPoints", typeof(CgPoints))]
        [XmlElement("PlanFeatures", typeof(PlanFeatures))]
        [XmlElement("Survey", typeof(Survey))]
        public LandXmlElementBase[] Items { get; set; }

        /// <summary>
        /// The string attributes are written only when not null, and nothing here checks their
        /// format.
        /// </summary>
        [XmlAttribute] public string date { get; set; }
        [XmlAttribute] public string time { get; set; }
        [XmlAttribute] public string version { get; set; }
        [XmlAttribute] public string language { get; set; }
        /// <summary>
        /// readOnly has no Specified companion, so it is always written, as false when it was never
        /// set.
        /// </summary>
        [XmlAttribute] public bool readOnly { get; set; }
        [XmlAttribute] public string LandXMLId { get; set; }
        [XmlAttribute] public string crc { get; set; }

        /// <summary>
        /// The array is passed without copying, so the helper sees exactly the current Items, null
        /// included.
        /// </summary>
        public IEnumerable<IGroupElement> GetChildGroupElements()
        {
            return GroupContainerElementUtils.GetChildGroupElements(this.GetItemsRef());
        }

        /// <summary>
        /// Returns the array stored in Items itself, not a copy, so replacing an entry through it
        /// changes the document.
        /// </summary>
        public IEnumerable<LandXmlElementBase> GetItemsRef()
        {
            return this.Items;
        }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class Application : LandXmlElementBase
    {
        /// <summary>
        /// This attribute uses a Specified flag. XmlSerializer writes timeStamp only while
        /// timeStampSpecified is true, and it sets the flag itself when it reads the attribute. The
        /// same pattern recurs below for state, pointGeometry, DTMAttribute and station.
        /// </summary>
        private DateTime timeStampField;
        private bool timeStampFieldSpecified;

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
        [XmlAttribute] public string manufacturer { get; set; }
        [XmlAttribute] public string version { get; set; }
        [XmlAttribute] public string manufacturerURL { get; set; }

        [XmlAttribute]
        public DateTime timeStamp
        {
            get { return this.timeStampField; }
            // Setting the value also raises the flag, so any assignment, such as timeStamp =
            // DateTime.Now, makes the attribute appear. Setting timeStampSpecified to false
            // afterwards hides the attribute while the value stays.
            set { this.timeStampField = value; this.timeStampFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool timeStampSpecified
        {
            get { return this.timeStampFieldSpecified; }
            set { this.timeStampFieldSpecified = value; }
        }

        /// <summary>
        /// Any text content of the Application element lands here as one string.
        /// </summary>
        [XmlText] public string Text { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class Units : LandXmlElementBase
    {
        /// <summary>
        /// Only a Metric child is mapped, so Item must be a Metric or null when it is written.
        /// </summary>
        [XmlElement("Metric", typeof(Metric))]
        public LandXmlElementBase Item { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class Metric : LandXmlElementBase
    {
        /// <summary>
        /// A new Metric starts with radians and meter. The other five enum attributes start at
        /// their first member: hectare, millimeter, cubicMeter, C (written celsius) and hPascal
        /// (written HPA). None of them has a Specified flag, so all seven attributes are always
        /// written, including temperature and pressure units a caller never set.
        /// </summary>
        public Metric()
        {
            this.angularUnit = angularType.radians;
            this.elevationUnit = elevationType.meter;
        }

        [XmlAttribute] public metArea areaUnit { get; set; }
        [XmlAttribute] public metLinear linearUnit { get; set; }
        [XmlAttribute] public metVolume volumeUnit { get; set; }
        [XmlAttribute] public metTemperature temperatureUnit { get; set; }
        [XmlAttribute] public metPressure pressureUnit { get; set; }
        [XmlAttribute] public angularType angularUnit { get; set; }
        [XmlAttribute] public elevationType elevationUnit { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class CgPoints : LandXmlElementBase, IGroupElement
    {
        private stateType stateField;
        private bool stateFieldSpecified;

        /// <summary>
        /// CgPoint, nested CgPoints and Feature children share this one array in document order, so
        /// code that wants only points has to filter by type.
        /// </summary>
        [XmlElement("CgPoint", typeof(CgPoint))]
        [XmlElement("CgPoints", typeof(CgPoints))]
        [XmlElement("Feature", typeof(Feature))]
        public LandXmlElementBase[] Items { get; set; }

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
        [XmlAttribute] public string code { get; set; }

        /// <summary>
        /// When unset, state is left out of the XML; see Application.timeStamp for the flag
        /// pattern.
        /// </summary>
        [XmlAttribute]
        public stateType state
        {
            get { return this.stateField; }
            set { this.stateField = value; this.stateFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get { return this.stateFieldSpecified; }
            set { this.stateFieldSpecified = value; }
        }

        /// <summary>Appends a CgPoint, a nested CgPoints or a Feature to the collection's items.</summary>
        public void AddPointOrFeature(LandXmlElementBase element)
        {
            // Items is never grown in place. A null array starts an empty list; otherwise the
            // current entries are copied, the new one is appended and a fresh array is stored. An
            // array taken earlier from GetItemsRef therefore keeps its old length.
            List<LandXmlElementBase> items = this.Items == null ? new List<LandXmlElementBase>() : this.Items.ToList();
            items.Add(element);
            this.Items = items.ToArray();
        }

        /// <summary>
        /// Returns the stored array itself, which is null until something is added or read.
        /// </summary>
        public IEnumerable<LandXmlElementBase> GetItemsRef()
        {
            return this.Items;
        }
    }

    /// <summary>A point: "northing easting [elevation]" as element text, with the LandXML 1.2 point attributes.</summary>
    public class PointType : LandXmlElementBase
    {
        /// <summary>
        /// NaN marks an absent coordinate for the Text getter and setter, while 0.0 counts as a
        /// real value.
        /// </summary>
        private double northingField = double.NaN;
        private double eastingField = double.NaN;
        private double zField = double.NaN;
        private stateType stateField;
        private bool stateFieldSpecified;
        private pointGeometryType pointGeometryField;
        private bool pointGeometryFieldSpecified;
        private DTMAttributeType dTMAttributeField;
        private bool dTMAttributeFieldSpecified;
        /// <summary>
        /// This private field is not serialized. Only featureRef, the feature's name, reaches the
        /// XML, so after reading GetFeatureTag returns null until AddFeatureTag is called.
        /// </summary>
        private Feature featureTagField;

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
        [XmlAttribute] public string code { get; set; }
        [XmlAttribute] public string pntRef { get; set; }
        [XmlAttribute] public string featureRef { get; set; }

        [XmlAttribute]
        public stateType state
        {
            get { return this.stateField; }
            set { this.stateField = value; this.stateFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get { return this.stateFieldSpecified; }
            set { this.stateFieldSpecified = value; }
        }

        [XmlAttribute]
        public pointGeometryType pointGeometry
        {
            get { return this.pointGeometryField; }
            set { this.pointGeometryField = value; this.pointGeometryFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool pointGeometrySpecified
        {
            get { return this.pointGeometryFieldSpecified; }
            set { this.pointGeometryFieldSpecified = value; }
        }

        [XmlAttribute]
        public DTMAttributeType DTMAttribute
        {
            get { return this.dTMAttributeField; }
            set { this.dTMAttributeField = value; this.dTMAttributeFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool DTMAttributeSpecified
        {
            get { return this.dTMAttributeFieldSpecified; }
            set { this.dTMAttributeFieldSpecified = value; }
        }

        /// <summary>
        /// The coordinates are XmlIgnore and travel only inside Text.
        /// </summary>
        [XmlIgnore]
        public double Northing
        {
            get { return this.northingField; }
            set { this.northingField = value; }
        }

        [XmlIgnore]
        public double Easting
        {
            get { return this.eastingField; }
            set { this.eastingField = value; }
        }

        [XmlIgnore]
        public double Z
        {
            get { return this.zField; }
            set { this.zField = value; }
        }

        /// <summary>True when the point takes part in a figure (run-time only).</summary>
        [XmlIgnore]
        public bool PointOnFigure { get; set; }

        [XmlText]
        public string Text
        {
            get
            {
                // When both plan coordinates are NaN, the getter returns null and the point is
                // written with no text.
                if (double.IsNaN(this.northingField) && double.IsNaN(this.eastingField))
                    return null;
                // Invariant culture keeps '.' as the decimal separator with no grouping. N 5010, E
                // 1002.5, Z 12.7 therefore gives "5010 1002.5 12.7" on any machine, which is the
                // form the setter parses back. A NaN elevation is simply left off.
                string text = string.Format(CultureInfo.InvariantCulture, "{0} {1}", this.northingField, this.eastingField);
                if (!double.IsNaN(this.zField))
                    text += " " + this.zField.ToString(CultureInfo.InvariantCulture);
                return text;
            }
            set
            {
                // Splitting on spaces, tabs and line breaks with empty entries removed accepts any
                // run of whitespace. Missing values become NaN: "5000 1000" leaves Z NaN, null or
                // empty text leaves all three NaN, and tokens past the third are ignored. A token
                // that is not a number makes double.Parse throw a FormatException.
                string[] parts = (value ?? string.Empty).Split(new char[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
                this.northingField = parts.Length > 0 ? double.Parse(parts[0], CultureInfo.InvariantCulture) : double.NaN;
                this.eastingField = parts.Length > 1 ? double.Parse(parts[1], CultureInfo.InvariantCulture) : double.NaN;
                this.zField = parts.Length > 2 ? double.Parse(parts[2], CultureInfo.InvariantCulture) : double.NaN;
            }
        }

        /// <summary>The Feature that holds the point's extended data; it is written beside the point, linked by featureRef.</summary>
        public Feature GetFeatureTag()
        {
            return this.featureTagField;
        }

        /// <summary>
        /// Stores the feature for GetFeatureTag and copies its name into featureRef, which is the
        /// only link written to XML. Passing null clears the stored feature but leaves featureRef
        /// unchanged.
        /// </summary>
        public void AddFeatureTag(Feature feature)
        {
            this.featureTagField = feature;
            if (feature != null)
                this.featureRef = feature.name;
        }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name", "code")]
    public class Feature : LandXmlElementBase
    {
        /// <summary>
        /// XmlElement on the array writes each Property as a direct child of Feature with no
        /// wrapping element, for example Property label="Group 1" value="Example".
        /// </summary>
        [XmlElement("Property")]
        public Property[] Property { get; set; }

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string code { get; set; }
        [XmlAttribute] public string source { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("label")]
    public class Property : LandXmlElementBase
    {
        [XmlAttribute] public string label { get; set; }
        [XmlAttribute] public string value { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class PlanFeatures : LandXmlElementBase
    {
        private stateType stateField;
        private bool stateFieldSpecified;

        /// <summary>
        /// PlanFeature elements likewise sit directly under PlanFeatures, one per array entry.
        /// </summary>
        [XmlElement("PlanFeature")]
        public PlanFeature[] PlanFeature { get; set; }

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }

        [XmlAttribute]
        public stateType state
        {
            get { return this.stateField; }
            set { this.stateField = value; this.stateFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get { return this.stateFieldSpecified; }
            set { this.stateFieldSpecified = value; }
        }

        public void AddPlanFeature(PlanFeature feature)
        {
            // Uses the same copy-and-replace as CgPoints.AddPointOrFeature: a null array starts
            // empty, and a new array is stored on every call.
            List<PlanFeature> items = this.PlanFeature == null ? new List<PlanFeature>() : this.PlanFeature.ToList();
            items.Add(feature);
            this.PlanFeature = items.ToArray();
        }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class PlanFeature : LandXmlElementBase
    {
        /// <summary>
        /// CoordGeom and Feature carry no XML attribute, so they are written as child elements
        /// named after the properties; a null one is left out.
        /// </summary>
        public CoordGeom CoordGeom { get; set; }

        public Feature Feature { get; set; }

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
        [XmlAttribute] public string oID { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class CoordGeom : LandXmlElementBase
    {
        /// <summary>
        /// Chain is the only geometry element mapped in Items.
        /// </summary>
        [XmlElement("Chain", typeof(Chain))]
        public LandXmlElementBase[] Items { get; set; }

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
    }

    /// <summary>A chain of point names (element text), with its code and terrain attributes.</summary>
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class Chain : LandXmlElementBase
    {
        /// <summary>
        /// station, pointGeometry and DTMAttribute use the Specified pattern, so each one is
        /// written only after it has been assigned or read.
        /// </summary>
        private double stationField;
        private bool stationFieldSpecified;
        private pointGeometryType pointGeometryField;
        private bool pointGeometryFieldSpecified;
        private DTMAttributeType dTMAttributeField;
        private bool dTMAttributeFieldSpecified;

        [XmlAttribute] public string name { get; set; }
        [XmlAttribute] public string desc { get; set; }
        [XmlAttribute] public string code { get; set; }

        [XmlAttribute]
        public double station
        {
            get { return this.stationField; }
            set { this.stationField = value; this.stationFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool stationSpecified
        {
            get { return this.stationFieldSpecified; }
            set { this.stationFieldSpecified = value; }
        }

        [XmlAttribute]
        public pointGeometryType pointGeometry
        {
            get { return this.pointGeometryField; }
            set { this.pointGeometryField = value; this.pointGeometryFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool pointGeometrySpecified
        {
            get { return this.pointGeometryFieldSpecified; }
            set { this.pointGeometryFieldSpecified = value; }
        }

        [XmlAttribute]
        public DTMAttributeType DTMAttribute
        {
            get { return this.dTMAttributeField; }
            set { this.dTMAttributeField = value; this.dTMAttributeFieldSpecified = true; }
        }

        [XmlIgnore]
        public bool DTMAttributeSpecified
        {
            get { return this.dTMAttributeFieldSpecified; }
            set { this.dTMAttributeFieldSpecified = value; }
        }

        /// <summary>
        /// The point names stay one unsplit string, so reading the example's chain gives back "EP1
        /// EP2".
        /// </summary>
        [XmlText] public string Text { get; set; }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class FieldNote : LandXmlElementBase
    {
        /// <summary>
        /// The text is declared as a string array so that element text arriving in more than one
        /// piece is kept as separate entries.
        /// </summary>
        [XmlText] public string[] Text { get; set; }
    }

    /// <summary>A list of 2D points as element text.</summary>
    public class PntList2D : LandXmlElementBase
    {
        /// <summary>
        /// The coordinate list stays raw text, and nothing here parses it.
        /// </summary>
        [XmlText] public string Text { get; set; }
    }

    /// <summary>A list of 3D points as element text.</summary>
    public class PntList3D : LandXmlElementBase
    {
        [XmlText] public string Text { get; set; }
    }
}
