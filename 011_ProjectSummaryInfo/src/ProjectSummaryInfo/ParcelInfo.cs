/*
 * Builds a Parcel element and fills the inherited descriptive members. Number is kept both in a
 * field and in a Number attribute.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class ParcelInfo : BaseInfo
    {
        private uint m_iNumber = 0;

        public ParcelInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing)
        {
            xml         = xmlDoc.CreateElement ("Parcel");
            Name        = sName;
            Description = sDescription;
            Style       = sStyle;
            Drawing     = sDrawing;
        }
        public uint Number
        {
            get
            {
                return m_iNumber;
            }
            set
            {
                m_iNumber = value;
                // XmlConvert writes the uint with invariant formatting, so 42 becomes "42" in any
                // culture.
                xml.SetAttribute ("Number", XmlConvert.ToString (m_iNumber));
            }
        }
    }
}
