#pragma warning disable 1591

namespace SymeZo.LandXML {
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [LandXMLEditorAttributes.IdPropertiesAttribute(new string[] {"name"})]
    public class ReducedObservation : LandXmlElementBase {
        
        private string adoptedAzimuthSurveyField;
        
        private string adoptedDistanceSurveyField;
        
        private double alignOffsetField;

        private bool alignOffsetFieldSpecified;
        
        private string alignRefField;
        
        private string alignStationNameField;
        
        private string azimuthAccClassField;
        
        private double azimuthAccuracyField;

        private bool azimuthAccuracyFieldSpecified;
        
        private double azimuthAdoptionFactorField;

        private bool azimuthAdoptionFactorFieldSpecified;
        
        private double azimuthField;
        
        private bool azimuthFieldSpecified;
        
        private string azimuthTypeField;
        
        private string[] coordGeomRefsField;
        
        private System.DateTime dateField;

        private bool dateFieldSpecified;
        
        private string descField;
        
        private string distanceAccClassField;
        
        private double distanceAccuracyField;

        private bool distanceAccuracyFieldSpecified;
        
        private double distanceAdoptionFactorField;

        private bool distanceAdoptionFactorFieldSpecified;
        
        private string distanceTypeField;
        
        private string equipmentUsedField;
        
        private double horizAngleField;
        
        private bool horizAngleFieldSpecified;
        
        private double horizDistanceField;

        private bool horizDistanceFieldSpecified;
        
        private LandXmlElementBase[] itemsField;
        
        private string mSLDistanceField;
        
        private string nameField;
        
        private OffsetVals offsetValsField;
        
        private string oIDField;
        
        private purposeType purposeField;

        private bool purposeFieldSpecified;
        
        private string setIDField;
        
        private string setupIDField;
        
        private double slopeDistanceField;

        private bool slopeDistanceFieldSpecified;
        
        private string spherDistanceField;
        
        private stateType stateField;

        private bool stateFieldSpecified;
        
        private double targetHeightField;

        private bool targetHeightFieldSpecified;
        
        private PointType targetPointField;
        
        private string targetSetupIDField;
        
        private double vertDistanceField;

        private bool vertDistanceFieldSpecified;
        
        private double zenithAngleField;

        private bool zenithAngleFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string adoptedAzimuthSurvey {
            get {
                return this.adoptedAzimuthSurveyField;
            }
            set {
                this.adoptedAzimuthSurveyField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string adoptedDistanceSurvey {
            get {
                return this.adoptedDistanceSurveyField;
            }
            set {
                this.adoptedDistanceSurveyField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double alignOffset {
            get {
                return this.alignOffsetField;
            }
            set {
                this.alignOffsetField = value;
                this.alignOffsetSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool alignOffsetSpecified {
            get {
                return this.alignOffsetFieldSpecified;
            }
            set {
                this.alignOffsetFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string alignRef {
            get {
                return this.alignRefField;
            }
            set {
                this.alignRefField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string alignStationName {
            get {
                return this.alignStationNameField;
            }
            set {
                this.alignStationNameField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double azimuth
        {
            get
            {
                return this.azimuthField;
            }
            set
            {
                this.azimuthField = value;
                this.azimuthSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string azimuthAccClass
        {
            get
            {
                return this.azimuthAccClassField;
            }
            set
            {
                this.azimuthAccClassField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double azimuthAccuracy {
            get {
                return this.azimuthAccuracyField;
            }
            set {
                this.azimuthAccuracyField = value;
                this.azimuthAccuracySpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool azimuthAccuracySpecified {
            get {
                return this.azimuthAccuracyFieldSpecified;
            }
            set {
                this.azimuthAccuracyFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double azimuthAdoptionFactor
        {
            get
            {
                return this.azimuthAdoptionFactorField;
            }
            set
            {
                this.azimuthAdoptionFactorField = value;
                this.azimuthAdoptionFactorSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool azimuthAdoptionFactorSpecified
        {
            get
            {
                return this.azimuthAdoptionFactorFieldSpecified;
            }
            set
            {
                this.azimuthAdoptionFactorFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool azimuthSpecified
        {
            get
            {
                return this.azimuthFieldSpecified;
            }
            set
            {
                this.azimuthFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string azimuthType
        {
            get
            {
                return this.azimuthTypeField;
            }
            set
            {
                this.azimuthTypeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string[] coordGeomRefs
        {
            get
            {
                return this.coordGeomRefsField;
            }
            set
            {
                this.coordGeomRefsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime date
        {
            get
            {
                return this.dateField;
            }
            set
            {
                this.dateField = value;
                this.dateSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool dateSpecified
        {
            get
            {
                return this.dateFieldSpecified;
            }
            set
            {
                this.dateFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string distanceAccClass
        {
            get
            {
                return this.distanceAccClassField;
            }
            set
            {
                this.distanceAccClassField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double distanceAccuracy {
            get {
                return this.distanceAccuracyField;
            }
            set {
                this.distanceAccuracyField = value;
                this.distanceAccuracySpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool distanceAccuracySpecified {
            get {
                return this.distanceAccuracyFieldSpecified;
            }
            set {
                this.distanceAccuracyFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double distanceAdoptionFactor
        {
            get
            {
                return this.distanceAdoptionFactorField;
            }
            set
            {
                this.distanceAdoptionFactorField = value;
                this.distanceAdoptionFactorSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool distanceAdoptionFactorSpecified
        {
            get
            {
                return this.distanceAdoptionFactorFieldSpecified;
            }
            set
            {
                this.distanceAdoptionFactorFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string distanceType {
            get {
                return this.distanceTypeField;
            }
            set {
                this.distanceTypeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string equipmentUsed {
            get {
                return this.equipmentUsedField;
            }
            set {
                this.equipmentUsedField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double horizAngle {
            get {
                return this.horizAngleField;
            }
            set {
                this.horizAngleField = value;
                this.horizAngleSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool horizAngleSpecified {
            get {
                return this.horizAngleFieldSpecified;
            }
            set {
                this.horizAngleFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double horizDistance {
            get {
                return this.horizDistanceField;
            }
            set {
                this.horizDistanceField = value;
                this.horizDistanceSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool horizDistanceSpecified {
            get {
                return this.horizDistanceFieldSpecified;
            }
            set {
                this.horizDistanceFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("FieldNote", typeof(FieldNote))]
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        public LandXmlElementBase[] Items {
            get {
                return this.itemsField;
            }
            set {
                this.itemsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string MSLDistance {
            get {
                return this.mSLDistanceField;
            }
            set {
                this.mSLDistanceField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        /// <remarks/>
        public OffsetVals OffsetVals {
            get {
                return this.offsetValsField;
            }
            set {
                this.offsetValsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string oID {
            get {
                return this.oIDField;
            }
            set {
                this.oIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public purposeType purpose {
            get {
                return this.purposeField;
            }
            set {
                this.purposeField = value;
                this.purposeSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool purposeSpecified {
            get {
                return this.purposeFieldSpecified;
            }
            set {
                this.purposeFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string setID {
            get {
                return this.setIDField;
            }
            set {
                this.setIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="IDREF")]
        public string setupID {
            get {
                return this.setupIDField;
            }
            set {
                this.setupIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double slopeDistance {
            get {
                return this.slopeDistanceField;
            }
            set {
                this.slopeDistanceField = value;
                this.slopeDistanceSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool slopeDistanceSpecified {
            get {
                return this.slopeDistanceFieldSpecified;
            }
            set {
                this.slopeDistanceFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string spherDistance {
            get {
                return this.spherDistanceField;
            }
            set {
                this.spherDistanceField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public stateType state {
            get {
                return this.stateField;
            }
            set {
                this.stateField = value;
                this.stateSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool stateSpecified {
            get {
                return this.stateFieldSpecified;
            }
            set {
                this.stateFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double targetHeight {
            get {
                return this.targetHeightField;
            }
            set {
                this.targetHeightField = value;
                this.targetHeightSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool targetHeightSpecified {
            get {
                return this.targetHeightFieldSpecified;
            }
            set {
                this.targetHeightFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        public PointType TargetPoint {
            get {
                return this.targetPointField;
            }
            set {
                this.targetPointField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="IDREF")]
        public string targetSetupID {
            get {
                return this.targetSetupIDField;
            }
            set {
                this.targetSetupIDField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double vertDistance {
            get {
                return this.vertDistanceField;
            }
            set {
                this.vertDistanceField = value;
                this.vertDistanceSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool vertDistanceSpecified {
            get {
                return this.vertDistanceFieldSpecified;
            }
            set {
                this.vertDistanceFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double zenithAngle {
            get {
                return this.zenithAngleField;
            }
            set {
                this.zenithAngleField = value;
                this.zenithAngleSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool zenithAngleSpecified {
            get {
                return this.zenithAngleFieldSpecified;
            }
            set {
                this.zenithAngleFieldSpecified = value;
            }
        }
    }
}

#pragma warning restore 1591
