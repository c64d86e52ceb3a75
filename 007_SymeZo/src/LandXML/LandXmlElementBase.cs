namespace SymeZo.LandXML {
    using System;
    using System.Collections.Generic;

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    public enum DTMAttributeType {
        
        /// <remarks/>
        determinebyfeature,
        
        /// <remarks/>
        donotinclude,
        
        /// <remarks/>
        spot,
        
        /// <remarks/>
        spotandbreak,
        
        /// <remarks/>
        @void,
        
        /// <remarks/>
        drapevoid,
        
        /// <remarks/>
        breakvoid,
        
        /// <remarks/>
        island,
        
        /// <remarks/>
        boundary,
        
        /// <remarks/>
        contour,
        
        /// <remarks/>
        feature,
        
        /// <remarks/>
        ground,
        
        /// <remarks/>
        xsection,
        
        /// <remarks/>
        user,

        General,

        Fall_Line_Pt,

        Intersection,

        Undefined,

        exposedfeature,

        rejectedpoint,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    public enum GPSSolutionFrequencyEnum {
        
        /// <remarks/>
        Unknown,
        
        /// <remarks/>
        L1,
        
        /// <remarks/>
        L2,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("L2 Squared")]
        L2Squared,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("Wide Lane")]
        WideLane,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("Narrow Lane")]
        NarrowLane,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("Iono Free")]
        IonoFree,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    public enum GPSSolutionTypeEnum {
        
        /// <remarks/>
        Unknown,
        
        /// <remarks/>
        Code,
        
        /// <remarks/>
        Float,
        
        /// <remarks/>
        Fixed,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("Network Float")]
        NetworkFloat,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("Network Fixed")]
        NetworkFixed,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("WAAS Float")]
        WAASFloat,
        
        /// <remarks/>
        [System.Xml.Serialization.XmlEnumAttribute("WAAS Fixed")]
        WAASFixed,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema=false)]
    [System.SerializableAttribute()]
    public enum ItemChoiceType {
        
        /// <remarks/>
        PntList2D,
        
        /// <remarks/>
        PntList3D,
    }

    public interface IGroupContainerElement : IGroupElement
    {
        IEnumerable<IGroupElement> GetChildGroupElements();
    }

    public interface IGroupElement
    {
        IEnumerable<LandXmlElementBase> GetItemsRef();
    }

    public interface ILandXmlElement
    {
        int GlobalIndex { get; set; }
    }
}
