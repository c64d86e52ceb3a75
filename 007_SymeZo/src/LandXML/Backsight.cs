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
    public class Backsight : LandXmlElementBase
    {
        private PointType backsightPointField;

        private LandXmlElementBase[] itemsField;

        private double targetHeightField;

        private bool targetHeightFieldSpecified;

        private double azimuthField;

        private bool azimuthFieldSpecified;

        private string idField;

        private string setupIDField;

        private double circleField;

        public PointType BacksightPoint
        {
            get
            {
                return backsightPointField;
            }
            set
            {
                backsightPointField = value;
            }
        }

        [XmlElement("FieldNote", typeof(FieldNote))]
        [XmlElement("Feature", typeof(Feature))]
        public LandXmlElementBase[] Items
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
        public double targetHeight
        {
            get
            {
                return targetHeightField;
            }
            set
            {
                targetHeightField = value;
                targetHeightFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool targetHeightSpecified
        {
            get
            {
                return targetHeightFieldSpecified;
            }
            set
            {
                targetHeightFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double azimuth
        {
            get
            {
                return azimuthField;
            }
            set
            {
                azimuthField = value;
                azimuthFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool azimuthSpecified
        {
            get
            {
                return azimuthFieldSpecified;
            }
            set
            {
                azimuthFieldSpecified = value;
            }
        }

        [XmlAttribute(DataType = "ID")]
        public string id
        {
            get
            {
                return idField;
            }
            set
            {
                idField = value;
            }
        }

        [XmlAttribute(DataType = "IDREF")]
        public string setupID
        {
            get
            {
                return setupIDField;
            }
            set
            {
                setupIDField = value;
            }
        }

        [XmlAttribute]
        public double circle
        {
            get
            {
                return circleField;
            }
            set
            {
                circleField = value;
            }
        }
    }
}
