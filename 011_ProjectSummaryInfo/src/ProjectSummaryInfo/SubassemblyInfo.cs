using System.Collections.Generic;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using System.Xml;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using acApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace ProjectSummaryInfo
{
    public class SubassemblyInfo : BaseInfo
    {
        #region Fields

        private bool m_bAttachedToOffsetAssembly;
        private XmlElement m_xePoints;
        private XmlElement m_xeLinks;
        private XmlElement m_xeShapes;
        private string m_sAssemblyName = "";
        private string m_sCodeSetStyleName = "";
        private string m_sDisplayName = "";

        private List<string> m_linkCodes = new List<string>();
        private List<string> m_pointCodes = new List<string>();
        private List<string> m_shapeCodes = new List<string>();
        private string m_sSideType = "";

        #endregion Fields

        #region Constructors

        public SubassemblyInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Subassembly");

            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
        }

        public SubassemblyInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing, List<string> pointCodes, List<string> linkCodes, List<string> shapeCodes, string sSideType)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Subassembly");

            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
            SideType = sSideType;

            if (pointCodes.Count > 0)
            {
                pointCodes.RemoveAll(pointCode => pointCode == string.Empty);
                m_xePoints = xmlDoc.CreateElement("Points");
                xml.AppendChild(m_xePoints);
                Points = pointCodes;
            }
            if (linkCodes.Count > 0)
            {
                linkCodes.RemoveAll(linkCode => linkCode == string.Empty);
                m_xeLinks = xmlDoc.CreateElement("Links");
                xml.AppendChild(m_xeLinks);
                Links = linkCodes;
            }
            if (shapeCodes.Count > 0)
            {
                shapeCodes.RemoveAll(shapeCode => shapeCode == string.Empty);
                m_xeShapes = xmlDoc.CreateElement("Shapes");
                xml.AppendChild(m_xeShapes);
                Shapes = shapeCodes;
            }
        }

        #endregion Constructors

        #region Properties

        public string Assembly
        {
            get { return m_sAssemblyName; }
            set { m_sAssemblyName = value; xml.SetAttribute("Assembly", m_sAssemblyName); }
        }

        public string CodeSetStyleName
        {
            get { return m_sCodeSetStyleName; }
            set { m_sCodeSetStyleName = value; xml.SetAttribute("CodeSetStyleName", m_sCodeSetStyleName); }
        }

        public string DisplayName
        {
            get { return m_sDisplayName; }
            set { m_sDisplayName = value; xml.SetAttribute("DisplayName", m_sDisplayName); }
        }

        public string SideType
        {
            get { return m_sSideType; }
            set { m_sSideType = value; xml.SetAttribute("SideType", m_sSideType); }
        }

        public bool IsAttachedToOffsetAssembly
        {
            get { return m_bAttachedToOffsetAssembly; }
            set { m_bAttachedToOffsetAssembly = value; xml.SetAttribute("AttachedToOffsetAssembly", XmlConvert.ToString(m_bAttachedToOffsetAssembly)); }
        }

        public List<string> Points
        {
            get
            {
                return m_pointCodes;
            }

            set
            {
                m_pointCodes = value;

                if (m_pointCodes.Count == 0) return;

                if (m_xePoints == null)
                {
                    m_xePoints = XmlDoc.CreateElement("Points");
                    xml.AppendChild(m_xePoints);
                }

                XmlElement xe = m_xePoints;
                xe.SetAttribute("Count", m_pointCodes.Count.ToString());
                clearXmlElements(ref xe);

                XmlElement xePoint;
                foreach (string pointCode in m_pointCodes)
                {
                    xePoint = XmlDoc.CreateElement("Point");
                    xePoint.SetAttribute("Code", pointCode);
                    xe.AppendChild(xePoint);
                }
            }
        }

        public List<string> Links
        {
            get
            {
                return m_linkCodes;
            }

            set
            {
                m_linkCodes = value;

                if (m_linkCodes.Count == 0) return;

                if (m_xeLinks == null)
                {
                    m_xeLinks = XmlDoc.CreateElement("Links");
                    xml.AppendChild(m_xeLinks);
                }

                XmlElement xe = m_xeLinks;
                xe.SetAttribute("Count", m_linkCodes.Count.ToString());
                clearXmlElements(ref xe);

                XmlElement xeLink;
                foreach (string linkCode in m_linkCodes)
                {
                    xeLink = XmlDoc.CreateElement("Link");
                    xeLink.SetAttribute("Code", linkCode);
                    xe.AppendChild(xeLink);
                }
            }
        }

        public List<string> Shapes
        {
            get
            {
                return m_shapeCodes;
            }
            set
            {
                m_shapeCodes = value;

                if (m_shapeCodes.Count == 0) return;

                if (m_xeShapes == null)
                {
                    m_xeShapes = XmlDoc.CreateElement("Shapes");
                    xml.AppendChild(m_xeShapes);
                }

                XmlElement xe = m_xeShapes;
                xe.SetAttribute("Count", m_shapeCodes.Count.ToString());
                clearXmlElements(ref xe);

                XmlElement xeShape;
                foreach (string shapeCode in m_shapeCodes)
                {
                    xeShape = XmlDoc.CreateElement("Shape");
                    xeShape.SetAttribute("Code", shapeCode);
                    xe.AppendChild(xeShape);
                }
            }
        }

        #endregion Properties
    }
}
