/*
 * Models a pipe network as one PipeNetwork element. Its attributes mirror the string properties,
 * and its Pipes and Structures child elements are rebuilt from lists. The constructor creates the
 * element, stores the document in XmlDoc and assigns the descriptive and reference values.
 * Assigning a non-empty list to Pipes or Structures creates the matching container on first use,
 * appends it to xml, sets its Count and appends each item's element. Items must be built with the
 * same XmlDocument, since their elements are appended directly.
 */
using System.Xml;
using System.Collections.Generic;

namespace ProjectSummaryInfo
{
	public class PipeNetworkInfo : BaseInfo
	{
        /// <summary>
        /// Both container elements stay null until the first non-empty list is assigned, so a
        /// network without parts has no such children.
        /// </summary>
        private System.Xml.XmlElement m_xePipes      = null;
        private System.Xml.XmlElement m_xeStructures = null;

        /// <summary>
        /// These strings mirror attributes; each one appears in the element only after its property
        /// has been set.
        /// </summary>
        private string m_sRefAlignment             = "";
        private string m_sRefSurface               = "";
        private string m_sPartsList                = "";
        private string m_sSectionLayer             = "";
        private string m_sPipePlanLabelStyle       = "";
        private string m_sPipePlanLayer            = "";
        private string m_sPipeProfileLabelStyle    = "";
        private string m_sPipeProfileLayer         = "";
        private string m_sStructurePlanLabelStyle  = "";
        private string m_sStructurePlanLayer       = "";
        private string m_sStructureProfileLabelStyle = "";
        private string m_sStructureProfileLayer    = "";
        /// <summary>
        /// The lists start empty and are reflected in XML only when replaced through the setters.
        /// Adding items to the list returned by a getter changes no XML.
        /// </summary>
        private List <PipeInfo>      m_pipes       = new List <PipeInfo>      ();
        private List <StructureInfo> m_structures  = new List <StructureInfo> ();

        /// <summary>
        /// XmlDoc is stored because the Pipes and Structures setters later call
        /// XmlDoc.CreateElement for their containers. This constructor assigns no style.
        /// </summary>
        public PipeNetworkInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sRefAlignment, string sRefSurface, bool bIsReference, string sDrawing)
		{
            XmlDoc             = xmlDoc;
            xml                = xmlDoc.CreateElement ("PipeNetwork");
            Name               = sName;
            Description        = sDescription;
            Drawing            = sDrawing;
            IsReference        = bIsReference;
            ReferenceAlignment = sRefAlignment;
            ReferenceSurface   = sRefSurface;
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
        /// <summary>
        /// PartsList and SectionLayer are plain strings copied verbatim into attributes of the same
        /// names.
        /// </summary>
        public string PartsList
        {
            get
            {
                return m_sPartsList;
            }
            set
            {
                m_sPartsList = value;
                xml.SetAttribute ("PartsList", m_sPartsList);
            }
        }
        public string SectionLayer
        {
            get
            {
                return m_sSectionLayer;
            }
            set
            {
                m_sSectionLayer = value;
                xml.SetAttribute ("SectionLayer", m_sSectionLayer);
            }
        }
        public string PipePlanLabelStyle
        {
            get
            {
                return m_sPipePlanLabelStyle;
            }
            set
            {
                m_sPipePlanLabelStyle = value;
                xml.SetAttribute ("PipePlanLabelStyle", m_sPipePlanLabelStyle);
            }
        }
        public string PipePlanLayer
        {
            get
            {
                return m_sPipePlanLayer;
            }
            set
            {
                m_sPipePlanLayer = value;
                xml.SetAttribute ("PipePlanLayer", m_sPipePlanLayer);
            }
        }
        public string PipeProfileLabelStyle
        {
            get
            {
                return m_sPipeProfileLabelStyle;
            }
            set
            {
                m_sPipeProfileLabelStyle = value;
                xml.SetAttribute ("PipeProfileLabelStyle", m_sPipeProfileLabelStyle);
            }
        }
        public string PipeProfileLayer
        {
            get
            {
                return m_sPipeProfileLayer;
            }
            set
            {
                m_sPipeProfileLayer = value;
                xml.SetAttribute ("PipeProfileLayer", m_sPipeProfileLayer);
            }
        }
        public string StructurePlanLabelStyle
        {
            get
            {
                return m_sStructurePlanLabelStyle;
            }
            set
            {
                m_sStructurePlanLabelStyle = value;
                xml.SetAttribute ("StructurePlanLabelStyle", m_sStructurePlanLabelStyle);
            }
        }
        public string StructurePlanLayer
        {
            get
            {
                return m_sStructurePlanLayer;
            }
            set
            {
                m_sStructurePlanLayer = value;
                xml.SetAttribute ("StructurePlanLayer", m_sStructurePlanLayer);
            }
        }
        public string StructureProfileLabelStyle
        {
            get
            {
                return m_sStructureProfileLabelStyle;
            }
            set
            {
                m_sStructureProfileLabelStyle = value;
                xml.SetAttribute ("StructureProfileLabelStyle", m_sStructureProfileLabelStyle);
            }
        }
        public string StructureProfileLayer
        {
            get
            {
                return m_sStructureProfileLayer;
            }
            set
            {
                m_sStructureProfileLayer = value;
                xml.SetAttribute ("StructureProfileLayer", m_sStructureProfileLayer);
            }
        }
        public List <PipeInfo> Pipes
        {
            get
            {
                return m_pipes;
            }
            set
            {
                m_pipes = value;

                // An empty list returns before any XML work, so a Pipes element built earlier
                // keeps its previous Count and children.
                if (m_pipes.Count == 0)
                    return;
                // The container is created and appended only once, and later assignments reuse it,
                // so the network never holds two Pipes elements.
                if (m_xePipes == null)
                {
                    m_xePipes = XmlDoc.CreateElement ("Pipes");
                    xml.AppendChild (m_xePipes);
                }
                // Count is set before clearXmlElements runs and before the pipes are appended; for
                // three pipes the attribute reads "3".
                m_xePipes.SetAttribute ("Count", m_pipes.Count.ToString ());
                clearXmlElements (ref m_xePipes);
                // Each pipe's element is appended itself, not a copy, so a PipeInfo element
                // already placed elsewhere moves here.
                foreach (PipeInfo pipe in m_pipes)
                {
                    m_xePipes.AppendChild (pipe.xml);
                }
            }
        }
        public List <StructureInfo> Structures
        {
            get
            {
                return m_structures;
            }
            set
            {
                m_structures = value;

                // Same rules as Pipes: an empty list leaves the XML untouched, the Structures
                // container is made once, and Count holds the list size as text.
                if (m_structures.Count == 0)
                    return;
                if (m_xeStructures == null)
                {
                    m_xeStructures = XmlDoc.CreateElement ("Structures");
                    xml.AppendChild (m_xeStructures);
                }
                m_xeStructures.SetAttribute ("Count", m_structures.Count.ToString ());
                clearXmlElements (ref m_xeStructures);
                foreach (StructureInfo structure in m_structures)
                {
                    // Each structure element must belong to XmlDoc, or AppendChild throws.
                    m_xeStructures.AppendChild (structure.xml);
                }
            }
        }
    }
}
