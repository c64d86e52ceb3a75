using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Xml.Serialization;

namespace SymeZo.LandXML
{
    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class Boundary : LandXmlElementBase
    {
        private Feature[] featureField;

        private LandXmlElementBase itemField;

        private PntListChoiceEnum PntListChoiceField;

        private surfBndType bndTypeField;

        private double areaField;

        private bool areaFieldSpecified;

        private bool edgeTrimField;

        private string nameField;

        private string descField;

        private stateType stateField;

        private bool stateFieldSpecified;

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

        [XmlElement("PntList3D", typeof(PntList3D))]
        [XmlElement("PntList2D", typeof(PntList2D))]
        [XmlChoiceIdentifier("PntListChoice")]
        public LandXmlElementBase Item
        {
            get
            {
                return itemField;
            }
            set
            {
                itemField = value;
            }
        }

        [XmlIgnore]
        public PntListChoiceEnum PntListChoice
        {
            get
            {
                return PntListChoiceField;
            }
            set
            {
                PntListChoiceField = value;
            }
        }

        [XmlAttribute]
        public surfBndType bndType
        {
            get
            {
                return bndTypeField;
            }
            set
            {
                bndTypeField = value;
            }
        }

        [XmlAttribute]
        public double area
        {
            get
            {
                return areaField;
            }
            set
            {
                areaField = value;
                areaFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool areaSpecified
        {
            get
            {
                return areaFieldSpecified;
            }
            set
            {
                areaFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public bool edgeTrim
        {
            get
            {
                return edgeTrimField;
            }
            set
            {
                edgeTrimField = value;
            }
        }

        [XmlAttribute]
        public string name
        {
            get
            {
                return nameField;
            }
            set
            {
                nameField = value;
            }
        }

        [XmlAttribute]
        public string desc
        {
            get
            {
                return descField;
            }
            set
            {
                descField = value;
            }
        }

        [XmlAttribute]
        public stateType state
        {
            get
            {
                return stateField;
            }
            set
            {
                stateField = value;
                stateFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get
            {
                return stateFieldSpecified;
            }
            set
            {
                stateFieldSpecified = value;
            }
        }
    }

    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class Breakline : LandXmlElementBase
    {
        private Feature[] featureField;

        private LandXmlElementBase itemField;

        private PntListChoiceEnum PntListChoiceField;

        private breakLineType brkTypeField;

        private bool brkTypeFieldSpecified;

        private string nameField;

        private string descField;

        private stateType stateField;

        private bool stateFieldSpecified;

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

        [XmlElement("PntList2D", typeof(PntList2D))]
        [XmlChoiceIdentifier("PntListChoice")]
        [XmlElement("PntList3D", typeof(PntList3D))]
        public LandXmlElementBase Item
        {
            get
            {
                return itemField;
            }
            set
            {
                itemField = value;
            }
        }

        [XmlIgnore]
        public PntListChoiceEnum PntListChoice
        {
            get
            {
                return PntListChoiceField;
            }
            set
            {
                PntListChoiceField = value;
            }
        }

        [XmlAttribute]
        public breakLineType brkType
        {
            get
            {
                return brkTypeField;
            }
            set
            {
                brkTypeField = value;
                brkTypeFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool brkTypeSpecified
        {
            get
            {
                return brkTypeFieldSpecified;
            }
            set
            {
                brkTypeFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public string name
        {
            get
            {
                return nameField;
            }
            set
            {
                nameField = value;
            }
        }

        [XmlAttribute]
        public string desc
        {
            get
            {
                return descField;
            }
            set
            {
                descField = value;
            }
        }

        [XmlAttribute]
        public stateType state
        {
            get
            {
                return stateField;
            }
            set
            {
                stateField = value;
                stateFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get
            {
                return stateFieldSpecified;
            }
            set
            {
                stateFieldSpecified = value;
            }
        }
    }

    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class Breaklines : LandXmlElementBase
    {
        private Breakline[] breaklineField;

        private Feature[] featureField;

        private RetWall[] retWallField;

        [XmlElement("Breakline")]
        public Breakline[] Breakline
        {
            get
            {
                return breaklineField;
            }
            set
            {
                breaklineField = value;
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

        [XmlElement("RetWall")]
        public RetWall[] RetWall
        {
            get
            {
                return retWallField;
            }
            set
            {
                retWallField = value;
            }
        }
    }

    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class BridgeElement : LandXmlElementBase
    {
        private Feature[] itemsField;

        private bridgeProjectType projectTypeField;

        private bool projectTypeFieldSpecified;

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
        public bridgeProjectType projectType
        {
            get
            {
                return projectTypeField;
            }
            set
            {
                projectTypeField = value;
                projectTypeFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool projectTypeSpecified
        {
            get
            {
                return projectTypeFieldSpecified;
            }
            set
            {
                projectTypeFieldSpecified = value;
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

    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("name")]
    public class Cant : LandXmlElementBase
    {
        private Feature[] featureField;

        private LandXmlElementBase[] itemsField;

        private double appliedCantConstantField;

        private bool appliedCantConstantFieldSpecified;

        private double equilibriumConstantField;

        private bool equilibriumConstantFieldSpecified;

        private double gaugeField;

        private string rotationPointField;

        private string nameField;

        private string descField;

        private stateType stateField;

        private bool stateFieldSpecified;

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

        [XmlElement("SpeedStation", typeof(SpeedStation))]
        [XmlElement("CantStation", typeof(CantStation))]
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
        public double appliedCantConstant
        {
            get
            {
                return appliedCantConstantField;
            }
            set
            {
                appliedCantConstantField = value;
                appliedCantConstantFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool appliedCantConstantSpecified
        {
            get
            {
                return appliedCantConstantFieldSpecified;
            }
            set
            {
                appliedCantConstantFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double equilibriumConstant
        {
            get
            {
                return equilibriumConstantField;
            }
            set
            {
                equilibriumConstantField = value;
                equilibriumConstantFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool equilibriumConstantSpecified
        {
            get
            {
                return equilibriumConstantFieldSpecified;
            }
            set
            {
                equilibriumConstantFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double gauge
        {
            get
            {
                return gaugeField;
            }
            set
            {
                gaugeField = value;
            }
        }

        [XmlAttribute]
        public string rotationPoint
        {
            get
            {
                return rotationPointField;
            }
            set
            {
                rotationPointField = value;
            }
        }

        [XmlAttribute]
        public string name
        {
            get
            {
                return nameField;
            }
            set
            {
                nameField = value;
            }
        }

        [XmlAttribute]
        public string desc
        {
            get
            {
                return descField;
            }
            set
            {
                descField = value;
            }
        }

        [XmlAttribute]
        public stateType state
        {
            get
            {
                return stateField;
            }
            set
            {
                stateField = value;
                stateFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool stateSpecified
        {
            get
            {
                return stateFieldSpecified;
            }
            set
            {
                stateFieldSpecified = value;
            }
        }
    }

    [GeneratedCode("xsd", "2.0.50727.42")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategory("code")]
    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    [SymeZo.LandXMLEditorAttributes.IdProperties("station")]
    public class CantStation : LandXmlElementBase
    {
        private double stationField;

        private double appliedCantField;

        private bool adverseField;

        private bool adverseFieldSpecified;

        private clockwise curvatureField;

        private spiralType transitionTypeField;

        private bool transitionTypeFieldSpecified;

        private double equilibriumCantField;

        private bool equilibriumCantFieldSpecified;

        private double speedField;

        private bool speedFieldSpecified;

        private double cantDeficiencyField;

        private bool cantDeficiencyFieldSpecified;

        private double cantExcessField;

        private bool cantExcessFieldSpecified;

        private double rateOfChangeOfAppliedCantOverLengthField;

        private bool rateOfChangeOfAppliedCantOverLengthFieldSpecified;

        private double rateOfChangeOfAppliedCantOverTimeField;

        private bool rateOfChangeOfAppliedCantOverTimeFieldSpecified;

        private double rateOfChangeOfCantDeficiencyOverTimeField;

        private bool rateOfChangeOfCantDeficiencyOverTimeFieldSpecified;

        private double cantGradientField;

        private bool cantGradientFieldSpecified;

        [XmlAttribute]
        public double station
        {
            get
            {
                return stationField;
            }
            set
            {
                stationField = value;
            }
        }

        [XmlAttribute]
        public double appliedCant
        {
            get
            {
                return appliedCantField;
            }
            set
            {
                appliedCantField = value;
            }
        }

        [XmlAttribute]
        public bool adverse
        {
            get
            {
                return adverseField;
            }
            set
            {
                adverseField = value;
                adverseFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool adverseSpecified
        {
            get
            {
                return adverseFieldSpecified;
            }
            set
            {
                adverseFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public clockwise curvature
        {
            get
            {
                return curvatureField;
            }
            set
            {
                curvatureField = value;
            }
        }

        [XmlAttribute]
        public spiralType transitionType
        {
            get
            {
                return transitionTypeField;
            }
            set
            {
                transitionTypeField = value;
                transitionTypeFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool transitionTypeSpecified
        {
            get
            {
                return transitionTypeFieldSpecified;
            }
            set
            {
                transitionTypeFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double equilibriumCant
        {
            get
            {
                return equilibriumCantField;
            }
            set
            {
                equilibriumCantField = value;
                equilibriumCantFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool equilibriumCantSpecified
        {
            get
            {
                return equilibriumCantFieldSpecified;
            }
            set
            {
                equilibriumCantFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double speed
        {
            get
            {
                return speedField;
            }
            set
            {
                speedField = value;
                speedFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool speedSpecified
        {
            get
            {
                return speedFieldSpecified;
            }
            set
            {
                speedFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double cantDeficiency
        {
            get
            {
                return cantDeficiencyField;
            }
            set
            {
                cantDeficiencyField = value;
                cantDeficiencyFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool cantDeficiencySpecified
        {
            get
            {
                return cantDeficiencyFieldSpecified;
            }
            set
            {
                cantDeficiencyFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double cantExcess
        {
            get
            {
                return cantExcessField;
            }
            set
            {
                cantExcessField = value;
                cantExcessFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool cantExcessSpecified
        {
            get
            {
                return cantExcessFieldSpecified;
            }
            set
            {
                cantExcessFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double rateOfChangeOfAppliedCantOverLength
        {
            get
            {
                return rateOfChangeOfAppliedCantOverLengthField;
            }
            set
            {
                rateOfChangeOfAppliedCantOverLengthField = value;
                rateOfChangeOfAppliedCantOverLengthFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool rateOfChangeOfAppliedCantOverLengthSpecified
        {
            get
            {
                return rateOfChangeOfAppliedCantOverLengthFieldSpecified;
            }
            set
            {
                rateOfChangeOfAppliedCantOverLengthFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double rateOfChangeOfAppliedCantOverTime
        {
            get
            {
                return rateOfChangeOfAppliedCantOverTimeField;
            }
            set
            {
                rateOfChangeOfAppliedCantOverTimeField = value;
                rateOfChangeOfAppliedCantOverTimeFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool rateOfChangeOfAppliedCantOverTimeSpecified
        {
            get
            {
                return rateOfChangeOfAppliedCantOverTimeFieldSpecified;
            }
            set
            {
                rateOfChangeOfAppliedCantOverTimeFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double rateOfChangeOfCantDeficiencyOverTime
        {
            get
            {
                return rateOfChangeOfCantDeficiencyOverTimeField;
            }
            set
            {
                rateOfChangeOfCantDeficiencyOverTimeField = value;
                rateOfChangeOfCantDeficiencyOverTimeFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool rateOfChangeOfCantDeficiencyOverTimeSpecified
        {
            get
            {
                return rateOfChangeOfCantDeficiencyOverTimeFieldSpecified;
            }
            set
            {
                rateOfChangeOfCantDeficiencyOverTimeFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double cantGradient
        {
            get
            {
                return cantGradientField;
            }
            set
            {
                cantGradientField = value;
                cantGradientFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool cantGradientSpecified
        {
            get
            {
                return cantGradientFieldSpecified;
            }
            set
            {
                cantGradientFieldSpecified = value;
            }
        }
    }

    [XmlType(AnonymousType = true)]
    [XmlRoot(IsNullable = false)]
    public class CgPoint : PointType
    {
        private survPntType pntSurvField;

        private bool pntSurvFieldSpecified;

        private double positionalUncertainityField;

        private bool positionalUncertainityFieldSpecified;

        private double localUncertainityField;

        private bool localUncertainityFieldSpecified;

        private string oIDField;

        private string surveyOrderField;

        private string surveyHorizontalOrderField;

        private string surveyVerticalOrderField;

        private string zoneNumberField;

        public CgPoint()
        {
        }

        public CgPoint(PointType Point)
        {
            MemberInfo[] members = typeof(PointType).GetMembers();
            foreach (MemberInfo memberInfo in members)
            {
                try
                {
                    switch (memberInfo.MemberType)
                    {
                        case MemberTypes.Field:
                            FieldInfo targetField = typeof(CgPoint).GetField(memberInfo.Name);
                            FieldInfo sourceField = typeof(PointType).GetField(memberInfo.Name);
                            targetField.SetValue(this, sourceField.GetValue(Point));
                            break;
                        case MemberTypes.Property:
                            PropertyInfo targetProperty = typeof(CgPoint).GetProperty(memberInfo.Name);
                            PropertyInfo sourceProperty = typeof(PointType).GetProperty(memberInfo.Name);
                            targetProperty.SetValue(this, sourceProperty.GetValue(Point, null), null);
                            break;
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        [XmlAttribute]
        public survPntType pntSurv
        {
            get
            {
                return pntSurvField;
            }
            set
            {
                pntSurvField = value;
                pntSurvFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool pntSurvSpecified
        {
            get
            {
                return pntSurvFieldSpecified;
            }
            set
            {
                pntSurvFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double positionalUncertainity
        {
            get
            {
                return positionalUncertainityField;
            }
            set
            {
                positionalUncertainityField = value;
                positionalUncertainityFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool positionalUncertainitySpecified
        {
            get
            {
                return positionalUncertainityFieldSpecified;
            }
            set
            {
                positionalUncertainityFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public double localUncertainity
        {
            get
            {
                return localUncertainityField;
            }
            set
            {
                localUncertainityField = value;
                localUncertainityFieldSpecified = true;
            }
        }

        [XmlIgnore]
        public bool localUncertainitySpecified
        {
            get
            {
                return localUncertainityFieldSpecified;
            }
            set
            {
                localUncertainityFieldSpecified = value;
            }
        }

        [XmlAttribute]
        public string oID
        {
            get
            {
                return oIDField;
            }
            set
            {
                oIDField = value;
            }
        }

        [XmlAttribute]
        public string surveyOrder
        {
            get
            {
                return surveyOrderField;
            }
            set
            {
                surveyOrderField = value;
            }
        }

        [XmlAttribute]
        public string surveyHorizontalOrder
        {
            get
            {
                return surveyHorizontalOrderField;
            }
            set
            {
                surveyHorizontalOrderField = value;
            }
        }

        [XmlAttribute]
        public string surveyVerticalOrder
        {
            get
            {
                return surveyVerticalOrderField;
            }
            set
            {
                surveyVerticalOrderField = value;
            }
        }

        [XmlAttribute]
        public string zoneNumber
        {
            get
            {
                return zoneNumberField;
            }
            set
            {
                zoneNumberField = value;
            }
        }
    }
}
