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
                "name"})]
    public class SurveyorCertificate : LandXmlElementBase
    {

        private string nameField;

        private string certificateTypeField;

        private System.DateTime surveyDateField;

        private bool surveyDateFieldSpecified;

        private string textCertificateField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string certificateType {
            get {
                return this.certificateTypeField;
            }
            set {
                this.certificateTypeField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="date")]
        public System.DateTime surveyDate {
            get {
                return this.surveyDateField;
            }
            set {
                this.surveyDateField = value;
                this.surveyDateFieldSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool surveyDateSpecified {
            get {
                return this.surveyDateFieldSpecified;
            }
            set {
                this.surveyDateFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string textCertificate {
            get {
                return this.textCertificateField;
            }
            set {
                this.textCertificateField = value;
            }
        }
    }
}
