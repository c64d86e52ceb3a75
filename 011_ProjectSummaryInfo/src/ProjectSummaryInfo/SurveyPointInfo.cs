/*
 * Describes one survey point as a "SurveyPoint" element built on PointInfo. Id, NetworkId and
 * Project each add an attribute when assigned.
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
    public class SurveyPointInfo : PointInfo
    {
        #region Fields

        private int m_iId;
        private int m_iNetworkId;
        private string m_sProject = "";

        #endregion Fields

        #region Constructors

        public SurveyPointInfo(ref XmlDocument xmlDoc)
        {
            xml = xmlDoc.CreateElement("SurveyPoint");
        }

        /// <summary>
        /// Drawing form: the element is created first, then the inherited Number, Description,
        /// Drawing and Name are assigned. Id and NetworkId stay unset.
        /// </summary>
        public SurveyPointInfo(ref XmlDocument xmlDoc, uint iNumber, string sDescription, string sRawDescription, string sDrawing, string sName)
        {
            xml = xmlDoc.CreateElement("SurveyPoint");

            Number = iNumber;
            Description = sDescription;
            Drawing = sDrawing;
            Name = sName;
        }

        /// <summary>
        /// Network form: assigns Id and NetworkId instead of Drawing, so their attributes are
        /// written at construction.
        /// </summary>
        public SurveyPointInfo(ref XmlDocument xmlDoc, uint iNumber, string sDescription, string sName, int iId, int iNetworkId)
        {
            xml = xmlDoc.CreateElement("SurveyPoint");

            Number = iNumber;
            Description = sDescription;
            Name = sName;
            Id = iId;
            NetworkId = iNetworkId;
        }

        #endregion Constructors

        #region Properties

        public int Id
        {
            get { return m_iId; }
            // The setters here write to xml, so it must exist first. XmlConvert renders the
            // integer culture-independently.
            set { m_iId = value; xml.SetAttribute("Id", XmlConvert.ToString(m_iId)); }
        }

        public int NetworkId
        {
            get { return m_iNetworkId; }
            set { m_iNetworkId = value; xml.SetAttribute("NetworkId", XmlConvert.ToString(m_iNetworkId)); }
        }

        /// <summary>
        /// Not set by any constructor; its attribute appears only after assignment.
        /// </summary>
        public string Project
        {
            get { return m_sProject; }
            set { m_sProject = value; xml.SetAttribute("Project", m_sProject); }
        }

        #endregion Properties
    }
}
