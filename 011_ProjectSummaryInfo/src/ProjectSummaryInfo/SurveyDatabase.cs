/*
 * Gathers one survey database into a "SurveyDatabase" XML element with three child containers,
 * "SurveyFigures", "SurveyPoints" and "SurveyNetworks". Each container is rebuilt from its info
 * list whenever that list is assigned. Scalar properties copy their value into attributes of the
 * root as they are set. getUnitInfo reads the current survey project's settings into those
 * attributes and stores the project in m_svProj, which the lazy name lookups then query through
 * the survey interop API. removeEmptyXmlNodes prunes the containers for empty lists once the lists
 * are final.
 */
using System;
using System.Collections.Generic;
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
    public class SurveyDatabase
    {
        #region Fields

        /// <summary>
        /// Survey document whose CurrentProject is checked by getUnitInfo and by each name loader.
        /// It must be assigned through SvDoc before any of those run, or they dereference null.
        /// </summary>
        private IAeccSurveyDocument m_svDoc = null;
        /// <summary>
        /// Project queried by the name loaders, set by getUnitInfo or SvProj. The loaders test
        /// m_svDoc.CurrentProject rather than this field, so it has to be set before them.
        /// </summary>
        private IAeccSurveyProject m_svProj = null;
        private bool m_bIsCurrent = false;
        /// <summary>
        /// Raw unit codes from the project settings. Each has a matching label field below that its
        /// setter fills from the code.
        /// </summary>
        private int m_iDistUnit = 0;
        private int m_iAngleUnit = 0;
        private int m_iDirectionUnit = 0;
        private int m_iTempuratureUnit = 0;
        private int m_iPressureUnit = 0;

        /// <summary>
        /// Root element and its three containers. The containers are appended in figures, points,
        /// networks order at construction and stay referenced here even after removeEmptyXmlNodes
        /// detaches them.
        /// </summary>
        private XmlElement m_xe;
        private XmlElement m_xeFigures;
        private XmlElement m_xePoints;
        private XmlElement m_xeNetworks;

        private string m_sPath = "";
        private string m_sProjectGUID = "";
        private string m_sName = "";
        private string m_sZone = "";
        private string m_sDistUnit = "";
        private string m_sAngleUnit = "";
        private string m_sDirectionUnit = "";
        private string m_sTempuratureUnit = "";
        private string m_sPressureUnit = "";

        private List<SurveyFigureInfo> m_figures = new List<SurveyFigureInfo>();
        private List<SurveyPointInfo> m_points = new List<SurveyPointInfo>();
        private List<SurveyNetworkInfo> m_networks = new List<SurveyNetworkInfo>();
        /// <summary>
        /// Name caches filled lazily by their getters. The dictionaries map each name to itself,
        /// while the lists keep project order and duplicates.
        /// </summary>
        private Dictionary<string, string> m_pointNames = new Dictionary<string, string>();
        private Dictionary<string, string> m_figureNames = new Dictionary<string, string>();
        private List<string> m_svPointNames = new List<string>();
        private List<string> m_svFigureNames = new List<string>();

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Builds the element tree before any setter runs, because every setter writes into m_xe or
        /// a container. Each info item's xml must come from the same xmlDoc, since AppendChild
        /// rejects nodes owned by another document. A null list throws in its setter at Count.
        /// </summary>
        public SurveyDatabase(ref XmlDocument xmlDoc, string sName, string sPath, List<SurveyFigureInfo> svFigures, List<SurveyPointInfo> svPoints, List<SurveyNetworkInfo> svNetworks)
        {
            m_xe = xmlDoc.CreateElement("SurveyDatabase");
            m_xeFigures = xmlDoc.CreateElement("SurveyFigures");
            m_xe.AppendChild(m_xeFigures);
            m_xePoints = xmlDoc.CreateElement("SurveyPoints");
            m_xe.AppendChild(m_xePoints);
            m_xeNetworks = xmlDoc.CreateElement("SurveyNetworks");
            m_xe.AppendChild(m_xeNetworks);

            Name = sName;
            Path = sPath;
            Figures = svFigures;
            Points = svPoints;
            Networks = svNetworks;
        }

        /// <summary>
        /// Same tree without content: the containers have no Count attribute and no children until
        /// Figures, Points or Networks is assigned.
        /// </summary>
        public SurveyDatabase(ref XmlDocument xmlDoc, string sName, string sPath)
        {
            m_xe = xmlDoc.CreateElement("SurveyDatabase");
            m_xeFigures = xmlDoc.CreateElement("SurveyFigures");
            m_xe.AppendChild(m_xeFigures);
            m_xePoints = xmlDoc.CreateElement("SurveyPoints");
            m_xe.AppendChild(m_xePoints);
            m_xeNetworks = xmlDoc.CreateElement("SurveyNetworks");
            m_xe.AppendChild(m_xeNetworks);

            Name = sName;
            Path = sPath;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Detaches the container of each empty list. Call it after the lists are final: a later
        /// assignment fills a container that is no longer under the root, and a second call on a
        /// container already removed makes RemoveChild throw.
        /// </summary>
        public void removeEmptyXmlNodes()
        {
            if (m_figures.Count == 0) m_xe.RemoveChild(m_xeFigures);
            if (m_points.Count == 0) m_xe.RemoveChild(m_xePoints);
            if (m_networks.Count == 0) m_xe.RemoveChild(m_xeNetworks);
        }

        /// <summary>
        /// Maps each point name to itself by walking the point numbers the project reports and
        /// fetching each point by number. Dictionary.Add throws if two points share a name. Without
        /// a current project nothing is assigned and the cache stays as it was.
        /// </summary>
        private void getPointNames()
        {
            if (m_svDoc.CurrentProject == null) return;

            Dictionary<string, string> dictionary = new Dictionary<string, string>();

            // The interop returns the numbers as an untyped value. It is cast to Array and each
            // element is unboxed to int, which throws if an element is not a boxed int.
            dynamic dynPointNums = m_svProj.GetPointNumbers();
            Array arrayPointNums = (Array)dynPointNums;

            for (int i = 0; i < arrayPointNums.Length; i++)
            {
                AeccSurveyPoint pt = m_svProj.GetPointByNumber((int)arrayPointNums.GetValue(i));
                dictionary.Add(pt.Name, pt.Name);
            }
            PointNames = dictionary;
        }

        /// <summary>
        /// Builds the same name-to-itself map from the project's Figures collection. Duplicate
        /// figure names make Add throw.
        /// </summary>
        private void getFigureNames()
        {
            if (m_svDoc.CurrentProject == null) return;

            Dictionary<string, string> dictionary = new Dictionary<string, string>();

            foreach (AeccSurveyFigure fig in m_svProj.Figures)
                dictionary.Add(fig.Name, fig.Name);

            FigureNames = dictionary;
        }

        /// <summary>
        /// List counterpart of getPointNames: names follow the order of the returned point numbers,
        /// duplicates included.
        /// </summary>
        private void getSvPointNames()
        {
            if (m_svDoc.CurrentProject == null) return;

            List<string> list = new List<string>();

            dynamic dynPointNums = m_svProj.GetPointNumbers();
            Array arrayPointNums = (Array)dynPointNums;

            for (int i = 0; i < arrayPointNums.Length; i++)
            {
                AeccSurveyPoint pt = m_svProj.GetPointByNumber((int)arrayPointNums.GetValue(i));
                list.Add(pt.Name);
            }
            SvPointNames = list;
        }

        /// <summary>
        /// Lists figure names in Figures enumeration order, keeping duplicates.
        /// </summary>
        private void getSvFigureNames()
        {
            if (m_svDoc.CurrentProject == null) return;

            List<string> list = new List<string>();

            foreach (AeccSurveyFigure fig in m_svProj.Figures)
                list.Add(fig.Name);

            SvFigureNames = list;
        }

        /// <summary>
        /// Stores the current project in m_svProj and copies its GUID, zone and unit codes into
        /// root attributes through the setters. Without a current project it does nothing, and
        /// m_svProj keeps its old value.
        /// </summary>
        public void getUnitInfo()
        {
            if (m_svDoc.CurrentProject != null)
            {
                m_svProj = m_svDoc.CurrentProject;
                IAeccSurveyProjectSettings pSet = m_svProj.GetProjectSettings();
                ProjectGUID = m_svProj.ProjectGUID;
                Zone = pSet.Zone;
                // An empty zone is recorded as "<None>" so the attribute is not left blank by this
                // method.
                if (Zone == string.Empty) Zone = "<None>";
                DistUnit = (int)pSet.DistanceUnit;
                AngleUnit = (int)pSet.AngleUnit;
                DirectionUnit = (int)pSet.DirectionUnit;
                TempuratureUnit = (int)pSet.TemperatureUnit;
                PressureUnit = (int)pSet.PressureUnit;
            }
        }

        #endregion Methods

        #region Properties

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; m_xe.SetAttribute("Name", m_sName); }
        }

        public string Path
        {
            get { return m_sPath; }
            set { m_sPath = value; m_xe.SetAttribute("Path", m_sPath); }
        }

        public string ProjectGUID
        {
            get { return m_sProjectGUID; }
            set { m_sProjectGUID = value; m_xe.SetAttribute("ProjectGUID", m_sProjectGUID); }
        }

        public string Zone
        {
            get { return m_sZone; }
            set { m_sZone = value; m_xe.SetAttribute("Zone", m_sZone); }
        }

        /// <summary>
        /// Stores the code and writes its label to the "DistanceUnit" attribute. A code outside the
        /// switch keeps the previous label: setting 2 then 7 leaves "Meter" in the attribute while
        /// DistUnit returns 7, and an unmatched first assignment writes an empty attribute.
        /// </summary>
        public int DistUnit
        {
            get { return m_iDistUnit; }
            set
            {
                m_iDistUnit = value;
                switch (m_iDistUnit)
                {
                    case 1:
                        m_sDistUnit = "International Foot";
                        break;
                    case 2:
                        m_sDistUnit = "Meter";
                        break;
                    case 3:
                        m_sDistUnit = "US Survey Foot";
                        break;
                }
                m_xe.SetAttribute("DistanceUnit", m_sDistUnit);
            }
        }

        /// <summary>
        /// Same pattern for the "AngleUnit" attribute with codes 1 to 5. An unmatched code keeps
        /// the last label.
        /// </summary>
        public int AngleUnit
        {
            get { return m_iAngleUnit; }
            set
            {
                m_iAngleUnit = value;
                switch (m_iAngleUnit)
                {
                    case 2:
                        m_sAngleUnit = "Decimal Degree";
                        break;
                    case 1:
                        m_sAngleUnit = "Degree DMS";
                        break;
                    case 3:
                        m_sAngleUnit = "Grads";
                        break;
                    case 4:
                        m_sAngleUnit = "Mils";
                        break;
                    case 5:
                        m_sAngleUnit = "Radians";
                        break;
                }
                m_xe.SetAttribute("AngleUnit", m_sAngleUnit);
            }
        }

        /// <summary>
        /// Same pattern for "DirectionUnit" with codes 1 to 3. Note that 3 maps to north azimuth
        /// and 2 to south azimuth.
        /// </summary>
        public int DirectionUnit
        {
            get { return m_iDirectionUnit; }
            set
            {
                m_iDirectionUnit = value;
                switch (m_iDirectionUnit)
                {
                    case 1:
                        m_sDirectionUnit = "Bearings";
                        break;
                    case 3:
                        m_sDirectionUnit = "North Azimuth";
                        break;
                    case 2:
                        m_sDirectionUnit = "South Azimuth";
                        break;
                }
                m_xe.SetAttribute("DirectionUnit", m_sDirectionUnit);
            }
        }

        /// <summary>
        /// Same pattern, writing the "TempuratureUnit" attribute for codes 1 to 3.
        /// </summary>
        public int TempuratureUnit
        {
            get { return m_iTempuratureUnit; }
            set
            {
                m_iTempuratureUnit = value;
                switch (m_iTempuratureUnit)
                {
                    case 2:
                        m_sTempuratureUnit = "Celcius";
                        break;
                    case 1:
                        m_sTempuratureUnit = "Farenheit";
                        break;
                    case 3:
                        m_sTempuratureUnit = "Kelvin";
                        break;
                }
                m_xe.SetAttribute("TempuratureUnit", m_sTempuratureUnit);
            }
        }

        /// <summary>
        /// Same pattern for the "PressureUnit" attribute with codes 1 to 3.
        /// </summary>
        public int PressureUnit
        {
            get { return m_iPressureUnit; }
            set
            {
                m_iPressureUnit = value;
                switch (m_iPressureUnit)
                {
                    case 1:
                        m_sPressureUnit = "Inches Hg";
                        break;
                    case 3:
                        m_sPressureUnit = "Millibars";
                        break;
                    case 2:
                        m_sPressureUnit = "Millimeters Hg";
                        break;
                }
                m_xe.SetAttribute("PressureUnit", m_sPressureUnit);
            }
        }

        /// <summary>
        /// Assigning stores the list reference itself, sets Count and rebuilds the container's
        /// children from each item's xml. Items added later to the returned list do not reach the
        /// XML until a list is assigned again.
        /// </summary>
        public List<SurveyFigureInfo> Figures
        {
            get
            {
                return m_figures;
            }

            set
            {
                m_figures = value;

                XmlElement xe = m_xeFigures;
                xe.SetAttribute("Count", m_figures.Count.ToString());
                // Empties the container by repeatedly removing FirstChild until it is null. An
                // item's xml that already sits under another parent is moved here by AppendChild.
                XmlNode nextNode = xe.FirstChild;
                while (nextNode != null)
                {
                    xe.RemoveChild(nextNode);
                    nextNode = xe.FirstChild;
                }
                for (int i = 0; i < m_figures.Count; i++)
                    xe.AppendChild(m_figures[i].xml);
            }
        }

        /// <summary>
        /// Same rebuild as Figures for the "SurveyPoints" container. Count reflects the list size
        /// at assignment; for example, three points give Count="3".
        /// </summary>
        public List<SurveyPointInfo> Points
        {
            get
            {
                return m_points;
            }

            set
            {
                m_points = value;

                XmlElement xe = m_xePoints;
                xe.SetAttribute("Count", m_points.Count.ToString());
                XmlNode nextNode = xe.FirstChild;
                while (nextNode != null)
                {
                    xe.RemoveChild(nextNode);
                    nextNode = xe.FirstChild;
                }
                for (int i = 0; i < m_points.Count; i++)
                    xe.AppendChild(m_points[i].xml);
            }
        }

        /// <summary>
        /// Lazy cache: an empty dictionary triggers getPointNames on every read, so a project with
        /// no points is queried each time. Assigning an empty dictionary forces a reload on the
        /// next read.
        /// </summary>
        public Dictionary<string, string> PointNames
        {
            get
            {
                if (m_pointNames.Count == 0) getPointNames();
                return m_pointNames;
            }
            set { m_pointNames = value; }
        }

        /// <summary>
        /// Same lazy rule, loading through getFigureNames.
        /// </summary>
        public Dictionary<string, string> FigureNames
        {
            get
            {
                if (m_figureNames.Count == 0) getFigureNames();
                return m_figureNames;
            }
            set { m_figureNames = value; }
        }

        /// <summary>
        /// Same lazy rule, loading through getSvPointNames.
        /// </summary>
        public List<string> SvPointNames
        {
            get
            {
                if (m_svPointNames.Count == 0) getSvPointNames();
                return m_svPointNames;
            }
            set { m_svPointNames = value; }
        }

        /// <summary>
        /// Same lazy rule, loading through getSvFigureNames.
        /// </summary>
        public List<string> SvFigureNames
        {
            get
            {
                if (m_svFigureNames.Count == 0) getSvFigureNames();
                return m_svFigureNames;
            }
            set { m_svFigureNames = value; }
        }

        /// <summary>
        /// Same rebuild for the "SurveyNetworks" container.
        /// </summary>
        public List<SurveyNetworkInfo> Networks
        {
            get
            {
                return m_networks;
            }

            set
            {
                m_networks = value;

                XmlElement xe = m_xeNetworks;
                xe.SetAttribute("Count", m_networks.Count.ToString());
                XmlNode nextNode = xe.FirstChild;
                while (nextNode != null)
                {
                    xe.RemoveChild(nextNode);
                    nextNode = xe.FirstChild;
                }
                for (int i = 0; i < m_networks.Count; i++)
                    xe.AppendChild(m_networks[i].xml);
            }
        }

        /// <summary>
        /// Root element for the caller to attach to its document. Containers detached by
        /// removeEmptyXmlNodes are no longer under it.
        /// </summary>
        public XmlElement xml
        {
            get { return m_xe; }
        }

        /// <summary>
        /// Plain flag with no XML attribute.
        /// </summary>
        public bool IsCurrent
        {
            get { return m_bIsCurrent; }
            set { m_bIsCurrent = value; }
        }

        public IAeccSurveyProject SvProj
        {
            get { return m_svProj; }
            set { m_svProj = value; }
        }

        public IAeccSurveyDocument SvDoc
        {
            get { return m_svDoc; }
            set { m_svDoc = value; }
        }

        #endregion Properties
    }
}
