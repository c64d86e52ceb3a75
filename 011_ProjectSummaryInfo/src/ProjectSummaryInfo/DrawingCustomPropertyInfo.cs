/*
 * Wraps one CustomProperty element created from the given document, and copies the Value property
 * into its Value attribute each time the setter runs.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class DrawingCustomPropertyInfo : BaseInfo
    {
        private string m_sValue = "";

        public DrawingCustomPropertyInfo(ref XmlDocument xmlDoc)
        {
            XmlDoc = xmlDoc;
            xml    = xmlDoc.CreateElement ("CustomProperty");
        }
        public string Value
        {
            get
            {
                return m_sValue;
            }
            set
            {
                m_sValue = value;
                xml.SetAttribute ("Value", m_sValue);
            }
        }
    }
}
