/*
 * Describes one survey network as a "SurveyNetwork" element whose Id and Project setters copy
 * their values into attributes. Each constructor keeps the caller's document in XmlDoc and creates
 * the element before any setter runs.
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
    public class SurveyNetworkInfo : BaseInfo
    {
        #region Fields

        private int m_iId;
        private string m_sProject = "";

        #endregion Fields

        #region Constructors

        public SurveyNetworkInfo(ref XmlDocument xmlDoc)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("SurveyNetwork");
        }

        public SurveyNetworkInfo(ref XmlDocument xmlDoc, int iId, string sName, string sDescription, string sDrawing)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("SurveyNetwork");

            Id = iId;
            Name = sName;
            Description = sDescription;
            Drawing = sDrawing;
        }

        /// <summary>
        /// Same as the four-argument form without Drawing, which stays unassigned.
        /// </summary>
        public SurveyNetworkInfo(ref XmlDocument xmlDoc, int iId, string sName, string sDescription)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("SurveyNetwork");

            Id = iId;
            Name = sName;
            Description = sDescription;
        }

        #endregion Constructors

        #region Properties

        public int Id
        {
            get { return m_iId; }
            // The attribute holds the last assigned value, rendered by XmlConvert without culture
            // formatting.
            set { m_iId = value; xml.SetAttribute("Id", XmlConvert.ToString(m_iId)); }
        }

        public string Project
        {
            get { return m_sProject; }
            // Not set by any constructor, so the attribute appears only after an explicit
            // assignment.
            set { m_sProject = value; xml.SetAttribute("Project", m_sProject); }
        }

        #endregion Properties
    }
}
