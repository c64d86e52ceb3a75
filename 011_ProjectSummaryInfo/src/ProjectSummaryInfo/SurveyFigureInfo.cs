/*
 * Describes one survey figure as a "SurveyFigure" XML element. Each property setter in this class
 * stores its value and copies it into an attribute of the same name. The constructors create the
 * element first and then apply values through the setters. This class therefore adds an attribute
 * only for properties that have been assigned, and the bare constructor adds none.
 */
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using System.Xml;
using Autodesk.AECC.Interop.UiSurvey;
using Autodesk.AECC.Interop.Survey;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using acApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace ProjectSummaryInfo
{
    public class SurveyFigureInfo : BaseInfo
    {
        #region Fields

        private int m_iId;
        private int m_iNetworkId;
        private bool m_bIsBreakline;
        private bool m_bIsClosed;
        private bool m_bIsLotLine;
        private int m_iPointCount;

        private string m_sSite = "";
        private string m_sProject = "";

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Bare form: callers assign properties afterwards, and each attribute from this class
        /// appears only on its first assignment.
        /// </summary>
        public SurveyFigureInfo(ref XmlDocument xmlDoc)
        {
            xml = xmlDoc.CreateElement("SurveyFigure");
        }

        public SurveyFigureInfo(ref XmlDocument xmlDoc, int iId, string sName, string sStyle, string sDrawing)
        {
            xml = xmlDoc.CreateElement("SurveyFigure");

            Id = iId;
            Name = sName;
            Style = sStyle;
            Drawing = sDrawing;
        }

        /// <summary>
        /// Full form: creates the element before any setter because the setters here write into
        /// xml. Project is not set by any constructor.
        /// </summary>
        public SurveyFigureInfo(ref XmlDocument xmlDoc, int iId, string sName, string sStyle, string sDrawing, int iNetworkId, bool bIsBreakline, bool bIsClosed, bool bIsLotLine, string sLayer, string sSite, int iPointCount)
        {
            xml = xmlDoc.CreateElement("SurveyFigure");

            Id = iId;
            Name = sName;
            Style = sStyle;
            Drawing = sDrawing;
            NetworkId = iNetworkId;
            IsBreakline = bIsBreakline;
            IsClosed = bIsClosed;
            IsLotLine = bIsLotLine;
            Layer = sLayer;
            Site = sSite;
            PointCount = iPointCount;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Integers and booleans pass through XmlConvert, so values are culture-independent and
        /// booleans become "true" or "false".
        /// </summary>
        public int Id
        {
            get { return m_iId; }
            set { m_iId = value; xml.SetAttribute("Id", XmlConvert.ToString(m_iId)); }
        }

        public bool IsBreakline
        {
            get { return m_bIsBreakline; }
            set { m_bIsBreakline = value; xml.SetAttribute("IsBreakline", XmlConvert.ToString(m_bIsBreakline)); }
        }

        public bool IsClosed
        {
            get { return m_bIsClosed; }
            set { m_bIsClosed = value; xml.SetAttribute("IsClosed", XmlConvert.ToString(m_bIsClosed)); }
        }

        public bool IsLotLine
        {
            get { return m_bIsLotLine; }
            set { m_bIsLotLine = value; xml.SetAttribute("IsLotLine", XmlConvert.ToString(m_bIsLotLine)); }
        }

        public string Site
        {
            get { return m_sSite; }
            set { m_sSite = value; xml.SetAttribute("Site", m_sSite); }
        }

        public int NetworkId
        {
            get { return m_iNetworkId; }
            set { m_iNetworkId = value; xml.SetAttribute("NetworkId", XmlConvert.ToString(m_iNetworkId)); }
        }

        public int PointCount
        {
            get { return m_iPointCount; }
            // Stored as given; nothing here derives it from a list of points.
            set { m_iPointCount = value; xml.SetAttribute("PointCount", XmlConvert.ToString(m_iPointCount)); }
        }

        public string Project
        {
            get { return m_sProject; }
            set { m_sProject = value; xml.SetAttribute("Project", m_sProject); }
        }

        #endregion Properties
    }
}
