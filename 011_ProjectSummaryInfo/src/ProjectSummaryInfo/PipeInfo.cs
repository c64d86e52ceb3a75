/*
 * Represents one pipe as a Pipe element created from the shared document. Each string property is
 * stored in a field and copied into an attribute of the same name by its setter. Both constructors
 * create the element before any assignment, because every setter here writes to xml. The
 * one-argument constructor creates only the bare element, so network, structure and rule set
 * values can be added later through the setters.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class PipeInfo : BaseInfo
	{
        /// <summary>
        /// The fields start as empty strings but are not written as attributes until they are
        /// assigned, so a Pipe built with the short constructor carries none of these attributes.
        /// </summary>
        private string m_sRefAlignment      = "";
        private string m_sRefSurface        = "";
        private string m_sNetwork           = "";
        private string m_sStartStructureId  = "";
        private string m_sStartStructure    = "";
        private string m_sEndStructureId    = "";
        private string m_sEndStructure      = "";
        private string m_sRuleSet = "";
        public PipeInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sRefAlignment, string sRefSurface, string sDrawing)
        {
            XmlDoc             = xmlDoc;
            // The element belongs to xmlDoc, so it can only be appended by a container from that
            // same document; AppendChild throws for a node owned by another document.
            xml                = xmlDoc.CreateElement ("Pipe");
            Name               = sName;
            Description        = sDescription;
            Style              = sStyle;
            Drawing            = sDrawing;
            ReferenceAlignment = sRefAlignment;
            ReferenceSurface   = sRefSurface;
        }
        public PipeInfo (ref XmlDocument xmlDoc)
        {
            XmlDoc = xmlDoc;
            xml    = xmlDoc.CreateElement ("Pipe");
        }
        public string ReferenceAlignment
        {
            get
            {
                return m_sRefAlignment;
            }
            set
            {
                m_sRefAlignment = value;
                xml.SetAttribute ("ReferenceAlignment", m_sRefAlignment);
            }
        }
        public string ReferenceSurface
        {
            get
            {
                return m_sRefSurface;
            }
            set
            {
                m_sRefSurface = value;
                xml.SetAttribute ("ReferenceSurface", m_sRefSurface);
            }
        }
        public string Network
        {
            get
            {
                return m_sNetwork;
            }
            set
            {
                m_sNetwork = value;
                xml.SetAttribute ("Network", m_sNetwork);
            }
        }
        /// <summary>
        /// The start and end structures each have an identifier and a name, written to separate
        /// attributes. Setting one does not touch the other.
        /// </summary>
        public string StartStructureId
        {
            get
            {
                return m_sStartStructureId;
            }
            set
            {
                m_sStartStructureId = value;
                xml.SetAttribute ("StartStructureId", m_sStartStructureId);
            }
        }
        public string StartStructure
        {
            get
            {
                return m_sStartStructure;
            }
            set
            {
                m_sStartStructure = value;
                xml.SetAttribute ("StartStructure", m_sStartStructure);
            }
        }
        public string EndStructureId
        {
            get
            {
                return m_sEndStructureId;
            }
            set
            {
                m_sEndStructureId = value;
                xml.SetAttribute ("EndStructureId", m_sEndStructureId);
            }
        }
        public string EndStructure
        {
            get
            {
                return m_sEndStructure;
            }
            set
            {
                m_sEndStructure = value;
                xml.SetAttribute ("EndStructure", m_sEndStructure);
            }
        }
        public string RuleSet
        {
            get
            {
                return m_sRuleSet;
            }
            set
            {
                m_sRuleSet = value;
                xml.SetAttribute ("RuleSet", m_sRuleSet);
            }
        }
    }
}
