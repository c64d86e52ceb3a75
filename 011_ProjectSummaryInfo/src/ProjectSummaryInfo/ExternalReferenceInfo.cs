/*
 * Builds an ExternalReference element from the given document and keeps its Status and File
 * attributes in step with the matching properties. An attribute is written only once its setter
 * runs, so values that were never set never appear in the output.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class ExternalReferenceInfo : BaseInfo
    {
        private string m_sStatus   = "";
        private string m_sFile     = "";
        public ExternalReferenceInfo(ref XmlDocument xmlDoc)
        {
            XmlDoc = xmlDoc;
            xml    = xmlDoc.CreateElement ("ExternalReference");
        }
        public string Status
        {
            get
            {
                return m_sStatus;
            }
            set
            {
                m_sStatus = value;
                xml.SetAttribute ("Status", m_sStatus);
            }
        }
        public string File
        {
            get
            {
                return m_sFile;
            }
            set
            {
                m_sFile = value;
                xml.SetAttribute ("File", m_sFile);
            }
        }
    }
}
