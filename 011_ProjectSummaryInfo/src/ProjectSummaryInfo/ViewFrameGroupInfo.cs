/*
 * Builds a ViewFrameGroup element from the given XmlDocument. The full constructor also sets the
 * inherited name, description, style, layer, drawing and reference values, while the short one
 * creates only the element. The document is kept in XmlDoc for later use by callers.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class ViewFrameGroupInfo : BaseInfo
    {

        private XmlDocument m_xmlDoc;

        public ViewFrameGroupInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, string sLayer, string sDrawing)
        {
            xml = xmlDoc.CreateElement("ViewFrameGroup");

            m_xmlDoc = xmlDoc;

            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Layer = sLayer;
            Drawing = sDrawing;
            IsReference = bIsReference;

        }

        public ViewFrameGroupInfo(ref XmlDocument xmlDoc)
        {
            xml = xmlDoc.CreateElement("ViewFrameGroup");
            m_xmlDoc = xmlDoc;
        }


        public XmlDocument XmlDoc
        {
            get { return m_xmlDoc; }
            set { m_xmlDoc = value; }
        }
    }
}
