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
                "id"})]
    public class TargetSetup : LandXmlElementBase
    {
        private double targetHeightField;

        private bool targetHeightFieldSpecified;

        private string idField;

        private double prismConstantField;

        private bool prismConstantFieldSpecified;

        private double edmTargetVertOffsetField;

        private bool edmTargetVertOffsetFieldSpecified;

        private LandXmlElementBase[] itemsField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double targetHeight {
            get {
                return this.targetHeightField;
            }
            set {
                this.targetHeightField = value;
                this.targetHeightFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool targetHeightSpecified {
            get {
                return this.targetHeightFieldSpecified;
            }
            set {
                this.targetHeightFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="ID")]
        public string id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double prismConstant {
            get {
                return this.prismConstantField;
            }
            set {
                this.prismConstantField = value;
                this.prismConstantFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool prismConstantSpecified {
            get {
                return this.prismConstantFieldSpecified;
            }
            set {
                this.prismConstantFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double edmTargetVertOffset {
            get {
                return this.edmTargetVertOffsetField;
            }
            set {
                this.edmTargetVertOffsetField = value;
                this.edmTargetVertOffsetFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool edmTargetVertOffsetSpecified {
            get {
                return this.edmTargetVertOffsetFieldSpecified;
            }
            set {
                this.edmTargetVertOffsetFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        [System.Xml.Serialization.XmlElementAttribute("FieldNote", typeof(FieldNote))]
        public LandXmlElementBase[] Items {
            get {
                return this.itemsField;
            }
            set {
                this.itemsField = value;
            }
        }
    }
}
