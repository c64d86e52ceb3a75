using System.Xml;
using System.Xml.XPath;
using SymeZo.LandXMLEditorAttributes;
using System;

namespace SymeZo.LandXML
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CoordinateSystem : LandXmlElementBase
    {
        private string compoundCoordinateSystemNameField;

        private string datumField;

        private string descField;

        private string ellipsoidNameField;

        private string epsgCodeField;

        private Feature[] featureField;

        private FieldNote[] fieldNoteField;

        private string fileLocationField;

        private string fittedCoordinateSystemNameField;

        private string geocentricCoordinateSystemNameField;

        private string geographicCoordinateSystemNameField;

        private string horizontalCoordinateSystemNameField;

        private string horizontalDatumField;

        private string localCoordinateSystemNameField;

        private string nameField;

        private string ogcWktCodeField;

        private string projectedCoordinateSystemNameField;

        private double rotationAngleField;

        private bool rotationAngleFieldSpecified;

        private PointType startField;

        private string verticalCoordinateSystemNameField;

        private string verticalDatumField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string compoundCoordinateSystemName
        {
            get
            {
                return this.compoundCoordinateSystemNameField;
            }
            set
            {
                this.compoundCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string datum
        {
            get
            {
                return this.datumField;
            }
            set
            {
                this.datumField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string desc
        {
            get
            {
                return this.descField;
            }
            set
            {
                this.descField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string ellipsoidName
        {
            get
            {
                return this.ellipsoidNameField;
            }
            set
            {
                this.ellipsoidNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string epsgCode
        {
            get
            {
                return this.epsgCodeField;
            }
            set
            {
                this.epsgCodeField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Feature
        {
            get
            {
                return this.featureField;
            }
            set
            {
                this.featureField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("FieldNote")]
        public FieldNote[] FieldNote
        {
            get
            {
                return this.fieldNoteField;
            }
            set
            {
                this.fieldNoteField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute(DataType = "anyURI")]
        public string fileLocation
        {
            get
            {
                return this.fileLocationField;
            }
            set
            {
                this.fileLocationField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string fittedCoordinateSystemName
        {
            get
            {
                return this.fittedCoordinateSystemNameField;
            }
            set
            {
                this.fittedCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string geocentricCoordinateSystemName
        {
            get
            {
                return this.geocentricCoordinateSystemNameField;
            }
            set
            {
                this.geocentricCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string geographicCoordinateSystemName
        {
            get
            {
                return this.geographicCoordinateSystemNameField;
            }
            set
            {
                this.geographicCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string horizontalCoordinateSystemName
        {
            get
            {
                return this.horizontalCoordinateSystemNameField;
            }
            set
            {
                this.horizontalCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string horizontalDatum
        {
            get
            {
                return this.horizontalDatumField;
            }
            set
            {
                this.horizontalDatumField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string localCoordinateSystemName
        {
            get
            {
                return this.localCoordinateSystemNameField;
            }
            set
            {
                this.localCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string ogcWktCode
        {
            get
            {
                return this.ogcWktCodeField;
            }
            set
            {
                this.ogcWktCodeField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string projectedCoordinateSystemName
        {
            get
            {
                return this.projectedCoordinateSystemNameField;
            }
            set
            {
                this.projectedCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double rotationAngle
        {
            get
            {
                return this.rotationAngleField;
            }
            set
            {
                this.rotationAngleField = value;
                this.rotationAngleFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool rotationAngleSpecified
        {
            get
            {
                return this.rotationAngleFieldSpecified;
            }
            set
            {
                this.rotationAngleFieldSpecified = value;
            }
        }

        /// <remarks/>
        public PointType Start
        {
            get
            {
                return this.startField;
            }
            set
            {
                this.startField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string verticalCoordinateSystemName
        {
            get
            {
                return this.verticalCoordinateSystemNameField;
            }
            set
            {
                this.verticalCoordinateSystemNameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string verticalDatum
        {
            get
            {
                return this.verticalDatumField;
            }
            set
            {
                this.verticalDatumField = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Corner : LandXmlElementBase
    {

        private Feature[] itemsField;

        private double staEndField;

        private bool staEndFieldSpecified;

        private double staStartField;

        private bool staStartFieldSpecified;

        private cornerType typeField;

        private bool typeFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Items
        {
            get
            {
                return this.itemsField;
            }
            set
            {
                this.itemsField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
                this.staEndFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool staEndSpecified
        {
            get
            {
                return this.staEndFieldSpecified;
            }
            set
            {
                this.staEndFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
                this.staStartFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool staStartSpecified
        {
            get
            {
                return this.staStartFieldSpecified;
            }
            set
            {
                this.staStartFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public cornerType type
        {
            get
            {
                return this.typeField;
            }
            set
            {
                this.typeField = value;
                this.typeFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool typeSpecified
        {
            get
            {
                return this.typeFieldSpecified;
            }
            set
            {
                this.typeFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Corrections : LandXmlElementBase
    {

        private bool applyRefractionCoefficientField;

        private bool applyRefractionCoefficientFieldSpecified;

        private LandXmlElementBase[] itemsField;

        private double prismEccentricityField;

        private bool prismEccentricityFieldSpecified;

        private double refractionCoefficientField;

        private bool refractionCoefficientFieldSpecified;

        private double sphericityField;

        private bool sphericityFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public bool applyRefractionCoefficient
        {
            get
            {
                return this.applyRefractionCoefficientField;
            }
            set
            {
                this.applyRefractionCoefficientField = value;
                this.applyRefractionCoefficientFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool applyRefractionCoefficientSpecified
        {
            get
            {
                return this.applyRefractionCoefficientFieldSpecified;
            }
            set
            {
                this.applyRefractionCoefficientFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("FieldNote", typeof(FieldNote))]
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        public LandXmlElementBase[] Items
        {
            get
            {
                return this.itemsField;
            }
            set
            {
                this.itemsField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double prismEccentricity
        {
            get
            {
                return this.prismEccentricityField;
            }
            set
            {
                this.prismEccentricityField = value;
                this.prismEccentricityFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool prismEccentricitySpecified
        {
            get
            {
                return this.prismEccentricityFieldSpecified;
            }
            set
            {
                this.prismEccentricityFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double refractionCoefficient
        {
            get
            {
                return this.refractionCoefficientField;
            }
            set
            {
                this.refractionCoefficientField = value;
                this.refractionCoefficientFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool refractionCoefficientSpecified
        {
            get
            {
                return this.refractionCoefficientFieldSpecified;
            }
            set
            {
                this.refractionCoefficientFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double sphericity
        {
            get
            {
                return this.sphericityField;
            }
            set
            {
                this.sphericityField = value;
                this.sphericityFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool sphericitySpecified
        {
            get
            {
                return this.sphericityFieldSpecified;
            }
            set
            {
                this.sphericityFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrashData : LandXmlElementBase
    {

        private LandXmlElementBase[] itemsField;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        [System.Xml.Serialization.XmlElementAttribute("CrashHistory", typeof(CrashHistory))]
        public LandXmlElementBase[] Items
        {
            get
            {
                return this.itemsField;
            }
            set
            {
                this.itemsField = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrashHistory : LandXmlElementBase
    {

        private double intersectionLocationField;

        private bool intersectionLocationFieldSpecified;

        private crashIntersectionRelation intersectionRelationField;

        private bool intersectionRelationFieldSpecified;

        private Feature[] itemsField;

        private double location1Field;

        private bool location1FieldSpecified;

        private double location2Field;

        private bool location2FieldSpecified;

        private crashSeverityType severityField;

        private bool severityFieldSpecified;

        private System.DateTime yearField;

        private bool yearFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double intersectionLocation
        {
            get
            {
                return this.intersectionLocationField;
            }
            set
            {
                this.intersectionLocationField = value;
                this.intersectionLocationFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool intersectionLocationSpecified
        {
            get
            {
                return this.intersectionLocationFieldSpecified;
            }
            set
            {
                this.intersectionLocationFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public crashIntersectionRelation intersectionRelation
        {
            get
            {
                return this.intersectionRelationField;
            }
            set
            {
                this.intersectionRelationField = value;
                this.intersectionRelationFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool intersectionRelationSpecified
        {
            get
            {
                return this.intersectionRelationFieldSpecified;
            }
            set
            {
                this.intersectionRelationFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Items
        {
            get
            {
                return this.itemsField;
            }
            set
            {
                this.itemsField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("location-1")]
        public double location1
        {
            get
            {
                return this.location1Field;
            }
            set
            {
                this.location1Field = value;
                this.location1FieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool location1Specified
        {
            get
            {
                return this.location1FieldSpecified;
            }
            set
            {
                this.location1FieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute("location-2")]
        public double location2
        {
            get
            {
                return this.location2Field;
            }
            set
            {
                this.location2Field = value;
                this.location2FieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool location2Specified
        {
            get
            {
                return this.location2FieldSpecified;
            }
            set
            {
                this.location2FieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public crashSeverityType severity
        {
            get
            {
                return this.severityField;
            }
            set
            {
                this.severityField = value;
                this.severityFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool severitySpecified
        {
            get
            {
                return this.severityFieldSpecified;
            }
            set
            {
                this.severityFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute(DataType = "date")]
        public System.DateTime year
        {
            get
            {
                return this.yearField;
            }
            set
            {
                this.yearField = value;
                this.yearFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool yearSpecified
        {
            get
            {
                return this.yearFieldSpecified;
            }
            set
            {
                this.yearFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name", "sta")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrossSect : LandXmlElementBase
    {
        private double angleSkewField;

        private bool angleSkewFieldSpecified;

        private double areaCutField;

        private bool areaCutFieldSpecified;

        private double areaFillField;

        private bool areaFillFieldSpecified;

        private double centroidCutField;

        private bool centroidCutFieldSpecified;

        private double centroidFillField;

        private bool centroidFillFieldSpecified;

        private CrossSectSurf[] crossSectSurfField;

        private string descField;

        private DesignCrossSectSurf[] designCrossSectSurfField;

        private Feature[] featureField;

        private string nameField;

        private string sectTypeField;

        private double staField;

        private double volumeCutField;

        private bool volumeCutFieldSpecified;

        private double volumeFillField;

        private bool volumeFillFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double angleSkew
        {
            get
            {
                return this.angleSkewField;
            }
            set
            {
                this.angleSkewField = value;
                this.angleSkewFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool angleSkewSpecified
        {
            get
            {
                return this.angleSkewFieldSpecified;
            }
            set
            {
                this.angleSkewFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double areaCut
        {
            get
            {
                return this.areaCutField;
            }
            set
            {
                this.areaCutField = value;
                this.areaCutFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool areaCutSpecified
        {
            get
            {
                return this.areaCutFieldSpecified;
            }
            set
            {
                this.areaCutFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double areaFill
        {
            get
            {
                return this.areaFillField;
            }
            set
            {
                this.areaFillField = value;
                this.areaFillFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool areaFillSpecified
        {
            get
            {
                return this.areaFillFieldSpecified;
            }
            set
            {
                this.areaFillFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double centroidCut
        {
            get
            {
                return this.centroidCutField;
            }
            set
            {
                this.centroidCutField = value;
                this.centroidCutFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool centroidCutSpecified
        {
            get
            {
                return this.centroidCutFieldSpecified;
            }
            set
            {
                this.centroidCutFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double centroidFill
        {
            get
            {
                return this.centroidFillField;
            }
            set
            {
                this.centroidFillField = value;
                this.centroidFillFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool centroidFillSpecified
        {
            get
            {
                return this.centroidFillFieldSpecified;
            }
            set
            {
                this.centroidFillFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("CrossSectSurf")]
        public CrossSectSurf[] CrossSectSurf
        {
            get
            {
                return this.crossSectSurfField;
            }
            set
            {
                this.crossSectSurfField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string desc
        {
            get
            {
                return this.descField;
            }
            set
            {
                this.descField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("DesignCrossSectSurf")]
        public DesignCrossSectSurf[] DesignCrossSectSurf
        {
            get
            {
                return this.designCrossSectSurfField;
            }
            set
            {
                this.designCrossSectSurfField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Feature
        {
            get
            {
                return this.featureField;
            }
            set
            {
                this.featureField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string sectType
        {
            get
            {
                return this.sectTypeField;
            }
            set
            {
                this.sectTypeField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double sta
        {
            get
            {
                return this.staField;
            }
            set
            {
                this.staField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double volumeCut
        {
            get
            {
                return this.volumeCutField;
            }
            set
            {
                this.volumeCutField = value;
                this.volumeCutFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool volumeCutSpecified
        {
            get
            {
                return this.volumeCutFieldSpecified;
            }
            set
            {
                this.volumeCutFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double volumeFill
        {
            get
            {
                return this.volumeFillField;
            }
            set
            {
                this.volumeFillField = value;
                this.volumeFillFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool volumeFillSpecified
        {
            get
            {
                return this.volumeFillFieldSpecified;
            }
            set
            {
                this.volumeFillFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrossSectPnt : PointType
    {

        private string alignRefField;

        private double alignRefStationField;

        private bool alignRefStationFieldSpecified;

        private dataFormatType dataFormatField;

        private string parcelRefField;

        private double parcelRefStationField;

        private bool parcelRefStationFieldSpecified;

        private string planFeatureRefField;

        private double planFeatureRefStationField;

        private bool planFeatureRefStationFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string alignRef
        {
            get
            {
                return this.alignRefField;
            }
            set
            {
                this.alignRefField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double alignRefStation
        {
            get
            {
                return this.alignRefStationField;
            }
            set
            {
                this.alignRefStationField = value;
                this.alignRefStationFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool alignRefStationSpecified
        {
            get
            {
                return this.alignRefStationFieldSpecified;
            }
            set
            {
                this.alignRefStationFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        [System.ComponentModel.DefaultValueAttribute(dataFormatType.desc)]
        public dataFormatType dataFormat
        {
            get
            {
                return this.dataFormatField;
            }
            set
            {
                this.dataFormatField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string parcelRef
        {
            get
            {
                return this.parcelRefField;
            }
            set
            {
                this.parcelRefField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double parcelRefStation
        {
            get
            {
                return this.parcelRefStationField;
            }
            set
            {
                this.parcelRefStationField = value;
                this.parcelRefStationFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool parcelRefStationSpecified
        {
            get
            {
                return this.parcelRefStationFieldSpecified;
            }
            set
            {
                this.parcelRefStationFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string planFeatureRef
        {
            get
            {
                return this.planFeatureRefField;
            }
            set
            {
                this.planFeatureRefField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double planFeatureRefStation
        {
            get
            {
                return this.planFeatureRefStationField;
            }
            set
            {
                this.planFeatureRefStationField = value;
                this.planFeatureRefStationFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool planFeatureRefStationSpecified
        {
            get
            {
                return this.planFeatureRefStationFieldSpecified;
            }
            set
            {
                this.planFeatureRefStationFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrossSects : LandXmlElementBase
    {

        private xsVolCalcMethodType calcMethodField;

        private bool calcMethodFieldSpecified;

        private CrossSect[] crossSectField;

        private bool curveCorrectionField;

        private bool curveCorrectionFieldSpecified;

        private string descField;

        private Feature[] featureField;

        private string nameField;

        private double shrinkFactorField;

        private bool shrinkFactorFieldSpecified;

        private stateType stateField;

        private bool stateFieldSpecified;

        private double swellFactorField;

        private bool swellFactorFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public xsVolCalcMethodType calcMethod
        {
            get
            {
                return this.calcMethodField;
            }
            set
            {
                this.calcMethodField = value;
                this.calcMethodFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool calcMethodSpecified
        {
            get
            {
                return this.calcMethodFieldSpecified;
            }
            set
            {
                this.calcMethodFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("CrossSect")]
        public CrossSect[] CrossSect
        {
            get
            {
                return this.crossSectField;
            }
            set
            {
                this.crossSectField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public bool curveCorrection
        {
            get
            {
                return this.curveCorrectionField;
            }
            set
            {
                this.curveCorrectionField = value;
                this.curveCorrectionFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool curveCorrectionSpecified
        {
            get
            {
                return this.curveCorrectionFieldSpecified;
            }
            set
            {
                this.curveCorrectionFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string desc
        {
            get
            {
                return this.descField;
            }
            set
            {
                this.descField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Feature
        {
            get
            {
                return this.featureField;
            }
            set
            {
                this.featureField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double shrinkFactor
        {
            get
            {
                return this.shrinkFactorField;
            }
            set
            {
                this.shrinkFactorField = value;
                this.shrinkFactorFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool shrinkFactorSpecified
        {
            get
            {
                return this.shrinkFactorFieldSpecified;
            }
            set
            {
                this.shrinkFactorFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public stateType state
        {
            get
            {
                return this.stateField;
            }
            set
            {
                this.stateField = value;
                this.stateFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool stateSpecified
        {
            get
            {
                return this.stateFieldSpecified;
            }
            set
            {
                this.stateFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double swellFactor
        {
            get
            {
                return this.swellFactorField;
            }
            set
            {
                this.swellFactorField = value;
                this.swellFactorFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool swellFactorSpecified
        {
            get
            {
                return this.swellFactorFieldSpecified;
            }
            set
            {
                this.swellFactorFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CrossSectSurf : LandXmlElementBase
    {

        private string descField;

        private Feature[] featureField;

        private string nameField;

        private string[] pntList2DField;

        private stateType stateField;

        private bool stateFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string desc
        {
            get
            {
                return this.descField;
            }
            set
            {
                this.descField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Feature
        {
            get
            {
                return this.featureField;
            }
            set
            {
                this.featureField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public string name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("PntList2D")]
        public string[] PntList2D
        {
            get
            {
                return this.pntList2DField;
            }
            set
            {
                this.pntList2DField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public stateType state
        {
            get
            {
                return this.stateField;
            }
            set
            {
                this.stateField = value;
                this.stateFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool stateSpecified
        {
            get
            {
                return this.stateFieldSpecified;
            }
            set
            {
                this.stateFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable = false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Curb : LandXmlElementBase
    {

        private Feature[] itemsField;

        private sideofRoadType sideofRoadField;

        private bool sideofRoadFieldSpecified;

        private double staEndField;

        private bool staEndFieldSpecified;

        private double staStartField;

        private bool staStartFieldSpecified;

        private curbType typeField;

        private bool typeFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Items
        {
            get
            {
                return this.itemsField;
            }
            set
            {
                this.itemsField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public sideofRoadType sideofRoad
        {
            get
            {
                return this.sideofRoadField;
            }
            set
            {
                this.sideofRoadField = value;
                this.sideofRoadFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool sideofRoadSpecified
        {
            get
            {
                return this.sideofRoadFieldSpecified;
            }
            set
            {
                this.sideofRoadFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
                this.staEndFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool staEndSpecified
        {
            get
            {
                return this.staEndFieldSpecified;
            }
            set
            {
                this.staEndFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
                this.staStartFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool staStartSpecified
        {
            get
            {
                return this.staStartFieldSpecified;
            }
            set
            {
                this.staStartFieldSpecified = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttribute()]
        public curbType type
        {
            get
            {
                return this.typeField;
            }
            set
            {
                this.typeField = value;
                this.typeFieldSpecified = true;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool typeSpecified
        {
            get
            {
                return this.typeFieldSpecified;
            }
            set
            {
                this.typeFieldSpecified = value;
            }
        }
    }
}
