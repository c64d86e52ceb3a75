/*
 * Describes a data shortcut and its consumer drawings, copying each string property into an
 * attribute of xml. setXmlData reads a shortcut definition document, taking the drawing file,
 * object type, name, handles and project description from fixed absolute paths. It also resolves a
 * %DSSysVar% prefix in the file name from the DSSYSVAR environment variable. Assigning
 * ConsumerDrawings builds a ConsumerDrawings child with one Drawing element per name. The
 * constructors only store the document and optional names, so xml has to exist before any setter
 * here runs.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace ProjectSummaryInfo
{
	public class ShortcutInfo : BaseInfo
	{
		private System.Xml.XmlElement m_xeRefDrawings = null;
        private string m_sDwgRelPath  = "";
		private string m_sType        = "";
		private string m_sProject     = "";
		private string m_sProjectDesc = "";
        private string m_sHandle      = "";
        private string m_sParentHandle = "";
        private List <String> m_refDrawings = new List <String> ();
        public ShortcutInfo()
		{
		}
		public ShortcutInfo (ref XmlDocument xmlDoc)
		{
			XmlDoc = xmlDoc;
		}
        /// <summary>
        /// Keeps only the text after the last colon, so "Site:EG" becomes "EG". A name without a
        /// colon stays whole, because LastIndexOf returns -1 and the substring starts at 0.
        /// </summary>
        public ShortcutInfo(ref XmlDocument xmlDoc, string sName)
        {
            XmlDoc = xmlDoc;
            int iColon = sName.LastIndexOf(":");
            Name = sName.Substring(iColon + 1);
        }
        public ShortcutInfo(ref XmlDocument xmlDoc, string sName, string sProject)
        {
            XmlDoc = xmlDoc;
            Name = sName;
            Project = sProject;
        }
        public void setXmlData(ref XmlDocument xd, ref XmlNode xn, string sProject)
        {
            // Each query starts at the document root and returns the first match, so only the
            // first Shortcut entry is read. A missing node or attribute throws out of this method.
            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/Shortcuts/Shortcut/Criteria/File");
            // Drawing first receives the raw file name and is overwritten below with the resolved
            // path.
            string sFile = Drawing = xn.Attributes["name"].Value;
            string ProjectRoot = String.Empty;
            try
            {
                ProjectRoot = System.Environment.GetEnvironmentVariable("DSSYSVAR");
            }
            catch (Exception)
            {

            }
            // The prefix is replaced only when the variable is set and non-empty; with DSSYSVAR
            // set to D:\Work, "%DSSysVar%Site\a.dwg" becomes "D:\Work\Site\a.dwg". The prefix test
            // is case-sensitive, and Replace substitutes every occurrence, not just the leading
            // one.
            if (ProjectRoot != null && ProjectRoot != String.Empty)
            {
                if (sFile.StartsWith("%DSSysVar%"))
                {
                    sFile = sFile.Replace("%DSSysVar%", ProjectRoot + "\\");
                }
            }
            Drawing = sFile;

            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/Shortcuts/Shortcut/Criteria/Object");
            Type = xn.Attributes["type"].Value;

            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/Shortcuts/Shortcut/Criteria/Object");
            Name = xn.Attributes["name"].Value;

            // sProject comes from the caller, not from the document.
            Project = sProject;

            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/ProjectDesc");
            ProjectDesc = xn.InnerText;

            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/Shortcuts/Shortcut/Criteria/Object");
            Handle = xn.Attributes["handleLow"].Value;

            // On return, the ref parameter xn points at the Criteria/Object node, the last one
            // selected.
            xn = xd.DocumentElement.SelectSingleNode("/ProjectInfo/Shortcuts/Shortcut/Criteria/Object");
            ParentHandle = xn.Attributes["parentHandleLow"].Value;
        }
        public string DwgRelPath
        {
            get
            {
                return m_sDwgRelPath;
            }
            set
            {
                m_sDwgRelPath = value;
                xml.SetAttribute ("DwgRelPath", m_sDwgRelPath);
            }
        }
        public string Type
        {
            get
            {
                return m_sType;
            }
            set
            {
                m_sType = value;
                xml.SetAttribute ("Type", m_sType);
            }
        }
        public string Project
        {
            get
            {
                return m_sProject;
            }
            set
            {
                m_sProject = value;
                xml.SetAttribute ("Project", m_sProject);
            }
        }
        public string ProjectDesc
        {
            get
            {
                return m_sProjectDesc;
            }
            set
            {
                m_sProjectDesc = value;
                xml.SetAttribute ("ProjectDesc", m_sProjectDesc);
            }
        }
        public string Handle
        {
            get
            {
                return m_sHandle;
            }
            set
            {
                m_sHandle = value;
                xml.SetAttribute ("Handle", m_sHandle);
            }
        }
        public string ParentHandle
        {
            get
            {
                return m_sParentHandle;
            }
            set
            {
                m_sParentHandle = value;
                xml.SetAttribute ("ParentHandle", m_sParentHandle);
            }
        }
        public List <String> ConsumerDrawings
        {
            get
            {
                return m_refDrawings;
            }
            set
            {
                m_refDrawings = value;

                // An empty list returns before any XML work and leaves any earlier
                // ConsumerDrawings element unchanged.
                if (m_refDrawings.Count == 0)
                    return;
                if (m_xeRefDrawings == null)
                {
                    m_xeRefDrawings = XmlDoc.CreateElement ("ConsumerDrawings");
                    xml.AppendChild (m_xeRefDrawings);
                }
                m_xeRefDrawings.SetAttribute ("Count", m_refDrawings.Count.ToString ());
                clearXmlElements (ref m_xeRefDrawings);
                // Every name, duplicates included, becomes its own Drawing element with a Name
                // attribute, all created from XmlDoc.
                foreach (String s in m_refDrawings)
                {
                    XmlElement xeDrawing = XmlDoc.CreateElement ("Drawing");
                    xeDrawing.SetAttribute ("Name", s);
                    m_xeRefDrawings.AppendChild (xeDrawing);
                }
            }
        }
	}// public class ShortcutInfo : BaseInfo
}
