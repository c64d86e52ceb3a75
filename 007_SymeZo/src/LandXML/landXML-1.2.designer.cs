namespace SymeZo.LandXML {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WideningLane : LandXmlElementBase
    {
        double beginFullWidthStaField;
        
        bool beginFullWidthStaFieldSpecified;
        
        double endFullWidthStaField;
        
        bool endFullWidthStaFieldSpecified;
        
        Feature[] itemsField;
        
        double offsetField;
        
        bool offsetFieldSpecified;
        
        sideofRoadType sideofRoadField;
        
        bool sideofRoadFieldSpecified;
        
        double staEndField;
        
        bool staEndFieldSpecified;
        
        double staStartField;
        
        bool staStartFieldSpecified;
        
        double wideningField;
        
        bool wideningFieldSpecified;
        
        double widthField;
        
        bool widthFieldSpecified;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double beginFullWidthSta
        {
            get
            {
                return this.beginFullWidthStaField;
            }
            set
            {
                this.beginFullWidthStaField = value;
                this.beginFullWidthStaFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool beginFullWidthStaSpecified
        {
            get
            {
                return this.beginFullWidthStaFieldSpecified;
            }
            set
            {
                this.beginFullWidthStaFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double endFullWidthSta
        {
            get
            {
                return this.endFullWidthStaField;
            }
            set
            {
                this.endFullWidthStaField = value;
                this.endFullWidthStaFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endFullWidthStaSpecified
        {
            get
            {
                return this.endFullWidthStaFieldSpecified;
            }
            set
            {
                this.endFullWidthStaFieldSpecified = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double offset
        {
            get
            {
                return this.offsetField;
            }
            set
            {
                this.offsetField = value;
                this.offsetFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool offsetSpecified
        {
            get
            {
                return this.offsetFieldSpecified;
            }
            set
            {
                this.offsetFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double widening
        {
            get
            {
                return this.wideningField;
            }
            set
            {
                this.wideningField = value;
                this.wideningFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool wideningSpecified
        {
            get
            {
                return this.wideningFieldSpecified;
            }
            set
            {
                this.wideningFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double width
        {
            get
            {
                return this.widthField;
            }
            set
            {
                this.widthField = value;
                this.widthFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool widthSpecified
        {
            get
            {
                return this.widthFieldSpecified;
            }
            set
            {
                this.widthFieldSpecified = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [SymeZo.LandXMLEditorAttributes.IdProperties(new string[] {"name"})]
    public class Zone : LandXmlElementBase
    {
        zoneCategoryType categoryField;
        
        string descField;
        
        zoneVertType endVertTypeField;
        
        bool endVertTypeFieldSpecified;
        
        double endVertValueField;
        
        bool endVertValueFieldSpecified;
        
        double endWidthField;
        
        bool endWidthFieldSpecified;
        
        LandXmlElementBase[] itemsField;
        
        string nameField;
        
        int priorityField;
        
        double staEndField;
        
        bool staEndFieldSpecified;
        
        zoneVertType startVertTypeField;
        
        double startVertValueField;
        
        double startWidthField;
        
        double staStartField;
        
        stateType stateField;
        
        bool stateFieldSpecified;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneCategoryType category
        {
            get
            {
                return this.categoryField;
            }
            set
            {
                this.categoryField = value;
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
        public zoneVertType endVertType
        {
            get
            {
                return this.endVertTypeField;
            }
            set
            {
                this.endVertTypeField = value;
                this.endVertTypeFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endVertTypeSpecified
        {
            get
            {
                return this.endVertTypeFieldSpecified;
            }
            set
            {
                this.endVertTypeFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double endVertValue
        {
            get
            {
                return this.endVertValueField;
            }
            set
            {
                this.endVertValueField = value;
                this.endVertValueFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endVertValueSpecified
        {
            get
            {
                return this.endVertValueFieldSpecified;
            }
            set
            {
                this.endVertValueFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double endWidth
        {
            get
            {
                return this.endWidthField;
            }
            set
            {
                this.endWidthField = value;
                this.endWidthFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endWidthSpecified
        {
            get
            {
                return this.endWidthFieldSpecified;
            }
            set
            {
                this.endWidthFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneSlope", typeof(ZoneSlope))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneWidth", typeof(ZoneWidth))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneCrossSectStructure", typeof(ZoneCrossSectStructure))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneMaterial", typeof(ZoneMaterial))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneCutFill", typeof(ZoneCutFill))]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int priority
        {
            get
            {
                return this.priorityField;
            }
            set
            {
                this.priorityField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneVertType startVertType
        {
            get
            {
                return this.startVertTypeField;
            }
            set
            {
                this.startVertTypeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double startVertValue
        {
            get
            {
                return this.startVertValueField;
            }
            set
            {
                this.startVertValueField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double startWidth
        {
            get
            {
                return this.startWidthField;
            }
            set
            {
                this.startWidthField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [SymeZo.LandXMLEditorAttributes.IdProperties(new string[] {"name"})]
    public class ZoneCrossSectStructure : LandXmlElementBase
    {
        string catalogReferenceField;
        
        double endOffsetField;
        
        double endOffsetElevField;
        
        Feature[] featureField;
        
        double[] innerConnectPntField;
        
        zoneOffsetType offsetModeField = zoneOffsetType.zone;
        
        string nameField;
        
        double[] outerConnectPntField;
        
        zonePlacementType placementField;
        
        string pntList2DField;
        
        double startOffsetField;
        
        double startOffsetElevField;
        
        zoneTransitionType transitionField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="anyURI")]
        public string catalogReference
        {
            get
            {
                return this.catalogReferenceField;
            }
            set
            {
                this.catalogReferenceField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(0)]
        public double endOffset
        {
            get
            {
                return this.endOffsetField;
            }
            set
            {
                this.endOffsetField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(0)]
        public double endOffsetElev
        {
            get
            {
                return this.endOffsetElevField;
            }
            set
            {
                this.endOffsetElevField = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double[] innerConnectPnt
        {
            get
            {
                return this.innerConnectPntField;
            }
            set
            {
                this.innerConnectPntField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(zoneOffsetType.zone)]
        public zoneOffsetType offsetMode
        {
            get
            {
                return this.offsetModeField;
            }
            set
            {
                this.offsetModeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double[] outerConnectPnt
        {
            get
            {
                return this.outerConnectPntField;
            }
            set
            {
                this.outerConnectPntField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(zonePlacementType.template)]
        public zonePlacementType placement
        {
            get
            {
                return this.placementField;
            }
            set
            {
                this.placementField = value;
            }
        }
        
        /// <remarks/>
        public string PntList2D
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(0)]
        public double startOffset
        {
            get
            {
                return this.startOffsetField;
            }
            set
            {
                this.startOffsetField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(0)]
        public double startOffsetElev
        {
            get
            {
                return this.startOffsetElevField;
            }
            set
            {
                this.startOffsetElevField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(zoneTransitionType.proportional)]
        public zoneTransitionType transition
        {
            get
            {
                return this.transitionField;
            }
            set
            {
                this.transitionField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ZoneCutFill : LandXmlElementBase
    {
        double cutSlopeField;
        
        bool cutSlopeFieldSpecified;
        
        double fillSlopeField;
        
        bool fillSlopeFieldSpecified;
        
        Feature[] itemsField;
        
        double staEndField;
        
        double staStartField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double cutSlope
        {
            get
            {
                return this.cutSlopeField;
            }
            set
            {
                this.cutSlopeField = value;
                this.cutSlopeFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool cutSlopeSpecified
        {
            get
            {
                return this.cutSlopeFieldSpecified;
            }
            set
            {
                this.cutSlopeFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double fillSlope
        {
            get
            {
                return this.fillSlopeField;
            }
            set
            {
                this.fillSlopeField = value;
                this.fillSlopeFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool fillSlopeSpecified
        {
            get
            {
                return this.fillSlopeFieldSpecified;
            }
            set
            {
                this.fillSlopeFieldSpecified = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ZoneHinge : LandXmlElementBase
    {
        zoneHingeType hingeTypeField;
        
        Feature[] itemsField;
        
        double staEndField;
        
        double staStartField;
        
        int zonePriorityRefField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneHingeType hingeType
        {
            get
            {
                return this.hingeTypeField;
            }
            set
            {
                this.hingeTypeField = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int zonePriorityRef
        {
            get
            {
                return this.zonePriorityRefField;
            }
            set
            {
                this.zonePriorityRefField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ZoneMaterial : LandXmlElementBase
    {
        Feature[] itemsField;
        
        zoneMaterialType materialField;
        
        double staEndField;
        
        double staStartField;
        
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneMaterialType material
        {
            get
            {
                return this.materialField;
            }
            set
            {
                this.materialField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [SymeZo.LandXMLEditorAttributes.IdProperties(new string[] {"name"})]
    public class Zones : LandXmlElementBase
    {
        string descField;
        
        LandXmlElementBase[] itemsField;
        
        string nameField;
        
        sideofRoadType sideField;
        
        stateType stateField;
        
        bool stateFieldSpecified;
        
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
        [System.Xml.Serialization.XmlElementAttribute("Zone", typeof(Zone))]
        [System.Xml.Serialization.XmlElementAttribute("Feature", typeof(Feature))]
        [System.Xml.Serialization.XmlElementAttribute("ZoneHinge", typeof(ZoneHinge))]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public sideofRoadType side
        {
            get
            {
                return this.sideField;
            }
            set
            {
                this.sideField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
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
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ZoneSlope : LandXmlElementBase
    {
        zoneVertType endVertTypeField;
        
        double endVertValueField;
        
        Feature[] itemsField;
        
        double parabolicEndStationField;
        
        bool parabolicEndStationFieldSpecified;
        
        double parabolicStartStationField;
        
        bool parabolicStartStationFieldSpecified;
        
        double staEndField;
        
        zoneVertType startVertTypeField;
        
        bool startVertTypeFieldSpecified;
        
        double startVertValueField;
        
        bool startVertValueFieldSpecified;
        
        double staStartField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneVertType endVertType
        {
            get
            {
                return this.endVertTypeField;
            }
            set
            {
                this.endVertTypeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double endVertValue
        {
            get
            {
                return this.endVertValueField;
            }
            set
            {
                this.endVertValueField = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double parabolicEndStation
        {
            get
            {
                return this.parabolicEndStationField;
            }
            set
            {
                this.parabolicEndStationField = value;
                this.parabolicEndStationFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool parabolicEndStationSpecified
        {
            get
            {
                return this.parabolicEndStationFieldSpecified;
            }
            set
            {
                this.parabolicEndStationFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double parabolicStartStation
        {
            get
            {
                return this.parabolicStartStationField;
            }
            set
            {
                this.parabolicStartStationField = value;
                this.parabolicStartStationFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool parabolicStartStationSpecified
        {
            get
            {
                return this.parabolicStartStationFieldSpecified;
            }
            set
            {
                this.parabolicStartStationFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public zoneVertType startVertType
        {
            get
            {
                return this.startVertTypeField;
            }
            set
            {
                this.startVertTypeField = value;
                this.startVertTypeFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool startVertTypeSpecified
        {
            get
            {
                return this.startVertTypeFieldSpecified;
            }
            set
            {
                this.startVertTypeFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double startVertValue
        {
            get
            {
                return this.startVertValueField;
            }
            set
            {
                this.startVertValueField = value;
                this.startVertValueFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool startVertValueSpecified
        {
            get
            {
                return this.startVertValueFieldSpecified;
            }
            set
            {
                this.startVertValueFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ZoneWidth : LandXmlElementBase
    {
        
        double endWidthField;
        
        bool endWidthFieldSpecified;
        
        Feature[] itemsField;
        
        double staEndField;
        
        double startWidthField;
        
        double staStartField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double endWidth
        {
            get
            {
                return this.endWidthField;
            }
            set
            {
                this.endWidthField = value;
                this.endWidthFieldSpecified = true;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool endWidthSpecified
        {
            get
            {
                return this.endWidthFieldSpecified;
            }
            set
            {
                this.endWidthFieldSpecified = value;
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
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staEnd
        {
            get
            {
                return this.staEndField;
            }
            set
            {
                this.staEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double startWidth
        {
            get
            {
                return this.startWidthField;
            }
            set
            {
                this.startWidthField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public double staStart
        {
            get
            {
                return this.staStartField;
            }
            set
            {
                this.staStartField = value;
            }
        }
    }
}
