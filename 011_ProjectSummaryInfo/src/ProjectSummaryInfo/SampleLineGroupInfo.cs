/*
 * Builds a SampleLineGroup element with the inherited descriptive and reference members, and adds
 * a SampleLineCount value held as text.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class SampleLineGroupInfo : BaseInfo
	{
        private string m_sSampleLineCount = "";

        public SampleLineGroupInfo(ref XmlDocument xmlDoc, string sName,                     string sDescription, string sStyle, bool bIsReference, string sDrawing)
        {
            xml = xmlDoc.CreateElement ("SampleLineGroup");
            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
            IsReference = bIsReference;
        }

        public string SampleLineCount
        {
            get
            {
                return m_sSampleLineCount;
            }
            set
            {
                m_sSampleLineCount = value;
                // The count is a string written verbatim, so a caller passing "12" gets
                // SampleLineCount="12" with no numeric check.
                xml.SetAttribute ("SampleLineCount", m_sSampleLineCount);
            }
        }
	}// public class SampleLineGroupInfo : BaseInfo
}
