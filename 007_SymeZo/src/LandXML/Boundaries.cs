using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;

namespace SymeZo.LandXML
{
    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class Boundaries : LandXmlElementBase
    {
        private Boundary[] boundaryField;

        private Feature[] featureField;

        [XmlElement("Boundary")]
        public Boundary[] Boundary
        {
            get
            {
                return boundaryField;
            }
            set
            {
                boundaryField = value;
            }
        }

        [XmlElement("Feature")]
        public Feature[] Feature
        {
            get
            {
                return featureField;
            }
            set
            {
                featureField = value;
            }
        }
    }
}
