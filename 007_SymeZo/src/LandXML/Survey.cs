namespace SymeZo.LandXML
{
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties(new string[] {
                "desc"})]
    public class Survey : LandXmlElementBase, IGroupContainerElement, IGroupElement
    {

        private string horizontalAccuracyField;

        private string verticalAccuracyField;

        private stateType stateField;

        private bool stateFieldSpecified;

        private System.DateTime dateField;

        private bool dateFieldSpecified;

        private System.DateTime startTimeField;

        private bool startTimeFieldSpecified;

        private System.DateTime endTimeField;

        private bool endTimeFieldSpecified;

        private string descField;

        private SurveyHeader surveyHeaderField;

        private LandXmlElementBase[] itemsField;

        private Equipment equipmentField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string horizontalAccuracy {
            get {
                return this.horizontalAccuracyField;
            }
            set {
                this.horizontalAccuracyField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string verticalAccuracy {
            get {
                return this.verticalAccuracyField;
            }
            set {
                this.verticalAccuracyField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public stateType state {
            get {
                return this.stateField;
            }
            set {
                this.stateField = value;
                this.stateFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool stateSpecified {
            get {
                return this.stateFieldSpecified;
            }
            set {
                this.stateFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime date {
            get {
                return this.dateField;
            }
            set {
                this.dateField = value;
                this.dateFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool dateSpecified {
            get {
                return this.dateFieldSpecified;
            }
            set {
                this.dateFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime startTime {
            get {
                return this.startTimeField;
            }
            set {
                this.startTimeField = value;
                this.startTimeFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool startTimeSpecified {
            get {
                return this.startTimeFieldSpecified;
            }
            set {
                this.startTimeFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime endTime {
            get {
                return this.endTimeField;
            }
            set {
                this.endTimeField = value;
                this.endTimeFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endTimeSpecified {
            get {
                return this.endTimeFieldSpecified;
            }
            set {
                this.endTimeFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string desc {
            get {
                return this.descField;
            }
            set {
                this.descField = value;
            }
        }

        public SurveyHeader SurveyHeader {
            get {
                return this.surveyHeaderField;
            }
            set {
                this.surveyHeaderField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("CgPoints", typeof(CgPoints))]
        [System.Xml.Serialization.XmlElementAttribute("ControlChecks", typeof(ControlChecks))]
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        [System.Xml.Serialization.XmlElementAttribute("FieldNote", typeof(FieldNote))]
        [System.Xml.Serialization.XmlElementAttribute("GPSPosition", typeof(GPSPosition))]
        [System.Xml.Serialization.XmlElementAttribute("GPSSetup", typeof(GPSSetup))]
        [System.Xml.Serialization.XmlElementAttribute("GPSVector", typeof(GPSVector))]
        [System.Xml.Serialization.XmlElementAttribute("InstrumentSetup", typeof(InstrumentSetup))]
        [System.Xml.Serialization.XmlElementAttribute("LaserSetup", typeof(LaserSetup))]
        [System.Xml.Serialization.XmlElementAttribute("ObservationGroup", typeof(ObservationGroup))]
        [System.Xml.Serialization.XmlElementAttribute("SurveyMonument", typeof(SurveyMonument))]
        [System.Xml.Serialization.XmlElementAttribute("TargetSetup", typeof(TargetSetup))]
        public LandXmlElementBase[] Items {
            get {
                return this.itemsField;
            }
            set {
                this.itemsField = value;
            }
        }

        public Equipment Equipment {
            get {
                return this.equipmentField;
            }
            set {
                this.equipmentField = value;
            }
        }

        public System.Collections.Generic.IEnumerable<IGroupElement> GetChildGroupElements()
        {
            return GroupContainerElementUtils.GetChildGroupElements(this.GetItemsRef());
        }

        public System.Collections.Generic.IEnumerable<LandXmlElementBase> GetItemsRef()
        {
            return this.itemsField;
        }
    }
}
