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
                "mntRef"})]
    public class SurveyMonument : LandXmlElementBase
    {
        private string stateField;

        private string mntRefField;

        private string purposeField;

        private string disturbedMonumentField;

        private string replacedMonumentField;

        private string adoptedSurveyField;

        private string disturbedAnnotationField;

        private string replacedAnnotationField;

        private System.DateTime disturbedDateField;

        private bool disturbedDateFieldSpecified;

        private System.DateTime replacedDateField;

        private bool replacedDateFieldSpecified;

        private Feature[] featureField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string state {
            get {
                return this.stateField;
            }
            set {
                this.stateField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string mntRef {
            get {
                return this.mntRefField;
            }
            set {
                this.mntRefField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string purpose {
            get {
                return this.purposeField;
            }
            set {
                this.purposeField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string disturbedMonument {
            get {
                return this.disturbedMonumentField;
            }
            set {
                this.disturbedMonumentField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string replacedMonument {
            get {
                return this.replacedMonumentField;
            }
            set {
                this.replacedMonumentField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string adoptedSurvey {
            get {
                return this.adoptedSurveyField;
            }
            set {
                this.adoptedSurveyField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string disturbedAnnotation {
            get {
                return this.disturbedAnnotationField;
            }
            set {
                this.disturbedAnnotationField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string replacedAnnotation {
            get {
                return this.replacedAnnotationField;
            }
            set {
                this.replacedAnnotationField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="date")]
        public System.DateTime disturbedDate {
            get {
                return this.disturbedDateField;
            }
            set {
                this.disturbedDateField = value;
                this.disturbedDateFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool disturbedDateSpecified {
            get {
                return this.disturbedDateFieldSpecified;
            }
            set {
                this.disturbedDateFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="date")]
        public System.DateTime replacedDate {
            get {
                return this.replacedDateField;
            }
            set {
                this.replacedDateField = value;
                this.replacedDateFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool replacedDateSpecified {
            get {
                return this.replacedDateFieldSpecified;
            }
            set {
                this.replacedDateFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Feature")]
        public Feature[] Feature {
            get {
                return this.featureField;
            }
            set {
                this.featureField = value;
            }
        }
    }
}
