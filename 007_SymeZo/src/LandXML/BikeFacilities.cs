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
    public class BikeFacilities : LandXmlElementBase
    {
        private Feature[] itemsField;

        private sideofRoadType sideofRoadField;

        private bool sideofRoadFieldSpecified;

        private double staStartField;

        private bool staStartFieldSpecified;

        private double staEndField;

        private bool staEndFieldSpecified;

        private double widthField;

        private bool widthFieldSpecified;

        [XmlElement("Feature")]
        public Feature[] Items
        {
            get
            {
                return itemsField;
            }
            set
            {
                itemsField = value;
            }
        }

        [XmlAttribute]
        public sideofRoadType sideofRoad
        {
            get
            {
                return sideofRoadField;
            }
            set
            {
                sideofRoadField = value;
                sideofRoadFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool sideofRoadSpecified
        {
            get
            {
                return sideofRoadFieldSpecified;
            }
            set
            {
                sideofRoadFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double staStart
        {
            get
            {
                return staStartField;
            }
            set
            {
                staStartField = value;
                staStartFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool staStartSpecified
        {
            get
            {
                return staStartFieldSpecified;
            }
            set
            {
                staStartFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double staEnd
        {
            get
            {
                return staEndField;
            }
            set
            {
                staEndField = value;
                staEndFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool staEndSpecified
        {
            get
            {
                return staEndFieldSpecified;
            }
            set
            {
                staEndFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double width
        {
            get
            {
                return widthField;
            }
            set
            {
                widthField = value;
                widthFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool widthSpecified
        {
            get
            {
                return widthFieldSpecified;
            }
            set
            {
                widthFieldSpecified = value;
            }
        }
    }
}
