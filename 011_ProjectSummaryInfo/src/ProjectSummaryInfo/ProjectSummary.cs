/*
 * Builds and writes an XML project summary. The constructor creates a document with a UTF-8
 * declaration and a ProjectSummary root holding Metadata (with Client and Owner), Drawings,
 * ShortcutProjects and SurveyDatabases. Assigning a list to Drawings, SurveyDatabases or
 * ShortcutProjects replaces that section's children with the items' elements and records the list
 * size in a Count attribute. Setting File opens an indented UTF-8 writer, and writeXmlFile later
 * saves the document through that writer, so File must be set before writing.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;

namespace ProjectSummaryInfo
{
    public class ProjectSummary
    {
        private XmlDocument m_xmlDoc = new XmlDocument();
        private string      m_sXmlFile = "";
        private XmlTextWriter m_xmlWriter;
        private XmlElement  m_xe;
	    private XmlElement  m_xeOwner;
	    private XmlElement  m_xeClient;
	    private XmlElement  m_xeMetadata;
	    /// <summary>
	    /// The section elements are kept here so the list setters and the write step can reach them
	    /// even while they are detached from the root.
	    /// </summary>
	    private XmlElement  m_xeSvDBs = null;
	    private XmlElement  m_xeDrawings = null;
	    private XmlElement  m_xeShortcutProjects = null;

        private System.Collections.Generic.List<Drawing> m_drawings = new List<Drawing>();
        private System.Collections.Generic.List<SurveyDatabase> m_SvDBs = new List<SurveyDatabase>();
        private System.Collections.Generic.List<ShortcutProjectInfo> m_shortcutProjects = new List<ShortcutProjectInfo>();

        public ProjectSummary()
        {
            m_xmlDoc = new XmlDocument();
            XmlDeclaration decl = m_xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", null);
            m_xmlDoc.AppendChild (decl);
            m_xe     = m_xmlDoc.CreateElement ("ProjectSummary");
            m_xmlDoc.AppendChild (m_xe);

            m_xeMetadata = m_xmlDoc.CreateElement ("Metadata");
            m_xe.AppendChild (m_xeMetadata);

            m_xeClient = m_xmlDoc.CreateElement ("Client");
            m_xeMetadata.AppendChild (m_xeClient);

		    m_xeOwner  = m_xmlDoc.CreateElement ("Owner");
            m_xeMetadata.AppendChild (m_xeOwner);

            m_xeDrawings = m_xmlDoc.CreateElement ("Drawings");
            m_xe.AppendChild (m_xeDrawings);

            m_xeShortcutProjects = m_xmlDoc.CreateElement ("ShortcutProjects");
            m_xe.AppendChild (m_xeShortcutProjects);

            m_xeSvDBs = m_xmlDoc.CreateElement ("SurveyDatabases");
            m_xe.AppendChild (m_xeSvDBs);
        }
        /// <summary>
        /// RemoveChild throws when the section is no longer a child of the root, as on a second
        /// call. The inner try blocks swallow that, so the remaining sections are still checked.
        /// </summary>
        public void removeEmptyXmlNodes ()
		{
			try
			{
				if (m_drawings.Count == 0)
				{
					try
					{
						m_xe.RemoveChild (m_xeDrawings);
					}
					catch
					{}
				}
				if (m_SvDBs.Count == 0)
				{
					try
					{
						m_xe.RemoveChild (m_xeSvDBs);
					}
					catch
					{}
				}
				if (m_shortcutProjects.Count == 0)
				{
					try
					{
						m_xe.RemoveChild (m_xeShortcutProjects);
					}
					catch
					{}
				}
			}
			catch
			{}
		}
		public void writeXmlFile ()
		{
			try
			{
				// While File is unset the path is empty and no writer exists, so nothing is
				// written.
				if (File == null || File == "")
				{
					return;
				}
				
				// AppendChild moves a node that is already a child, so these lines restore removed
				// sections and reorder the root. With all three lists non-empty, Metadata,
				// Drawings, ShortcutProjects, SurveyDatabases becomes Metadata, Drawings,
				// SurveyDatabases, ShortcutProjects.
				if (m_drawings.Count > 0)
					m_xe.AppendChild (m_xeDrawings);
				if (m_SvDBs.Count > 0)
					m_xe.AppendChild (m_xeSvDBs);
				if (m_shortcutProjects.Count > 0)
					m_xe.AppendChild (m_xeShortcutProjects);

				// The writer is closed after one save, so a second writeXmlFile call fails inside
				// the try and is ignored unless File is set again.
				m_xmlDoc.WriteTo (m_xmlWriter);
				m_xmlWriter.Flush ();
				m_xmlWriter.Close ();
			}
			catch
			{}
		}
		public string File
		{
			get
			{
				return m_sXmlFile;
			}
			set
			{
				m_sXmlFile = value;
				// Creating the writer opens the file at once, creating or truncating it before any
				// content is written.
				m_xmlWriter = new XmlTextWriter(m_sXmlFile, System.Text.Encoding.UTF8);
				m_xmlWriter.Formatting = Formatting.Indented;
			}
		}
        public XmlDocument xmlDoc
        {
            get
            {
                return m_xmlDoc;
            }
            set
            {
                m_xmlDoc = value;
            }
        }
        public List <Drawing> Drawings
        {
            get
            {
                return m_drawings;
            }
            set
            {
                m_drawings = value;
                XmlElement xeDrawings = m_xeDrawings;
                List <Drawing> drawings = m_drawings;
                xeDrawings.SetAttribute ("Count", drawings.Count.ToString ());
                
                // Removes every existing child by repeatedly taking the current first child, which
                // avoids iterating over a collection that shrinks.
                XmlNode childNode = xeDrawings.FirstChild;
                while (childNode != null)
                {
                    xeDrawings.RemoveChild (childNode);
                    childNode = xeDrawings.FirstChild;
                }
                foreach (Drawing drawing in drawings)
                {
                    // Each drawing's own removeEmptyXmlNodes runs before its element is attached.
                    drawing.removeEmptyXmlNodes ();
                    xeDrawings.AppendChild (drawing.xml);
                }
            }
        }
        public List <SurveyDatabase> SurveyDatabases
        {
            get
            {
                return m_SvDBs;
            }
            set
            {
                m_SvDBs = value;
                XmlElement xeSvDBs = m_xeSvDBs;
                List <SurveyDatabase> svDBs = m_SvDBs;
                // Count is written even for an empty list, so an empty list yields Count="0" and
                // no children.
                xeSvDBs.SetAttribute ("Count", svDBs.Count.ToString ());
                
                XmlNode childNode = xeSvDBs.FirstChild;
                while (childNode != null)
                {
                    xeSvDBs.RemoveChild (childNode);
                    childNode = xeSvDBs.FirstChild;
                }
                foreach (SurveyDatabase svDB in svDBs)
                {
                    xeSvDBs.AppendChild (svDB.xml);
                }
            }
        }
        public List <ShortcutProjectInfo> ShortcutProjects
        {
            get
            {
                return m_shortcutProjects;
            }
            set
            {
                m_shortcutProjects = value;
                XmlElement xeShortcutProjects = m_xeShortcutProjects;
                List <ShortcutProjectInfo> shortcutProjects = m_shortcutProjects;
                xeShortcutProjects.SetAttribute ("Count", shortcutProjects.Count.ToString ());
                
                XmlNode childNode = xeShortcutProjects.FirstChild;
                while (childNode != null)
                {
                    xeShortcutProjects.RemoveChild (childNode);
                    childNode = xeShortcutProjects.FirstChild;
                }
                foreach (ShortcutProjectInfo shortcutProject in shortcutProjects)
                {
                    xeShortcutProjects.AppendChild (shortcutProject.xml);
                }
            }
        }
    }
}
