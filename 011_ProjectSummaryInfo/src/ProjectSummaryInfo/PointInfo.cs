/*
 * Describes one point as a Point element whose number, raw description, label style and survey
 * flag are stored in fields and copied into attributes by their setters. The parameterless
 * constructor creates no element; PointGroupInfo's constructors run it implicitly and then create
 * their own element. The other constructors create the Point element before assigning anything,
 * because these setters write to xml.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class PointInfo : BaseInfo
	{
		private uint    m_iNumber           = 0;
		private string  m_sRawDescription   = "";
		private string  m_sLabelStyle       = "";
		private bool    m_bIsSurveyPoint    = false;
		public PointInfo ()
		{
		}
		public PointInfo (ref XmlDocument xmlDoc)
		{
			xml    = xmlDoc.CreateElement ("Point");
		}
		/// <summary>
		/// The six-argument and nine-argument constructors take description, raw description and
		/// name in different positions, so arguments must follow each signature exactly. This one
		/// sets no style, label style or layer.
		/// </summary>
		public PointInfo (ref XmlDocument xmlDoc, uint iNumber, string sDescription, string sRawDescription, string sDrawing, string sName)
		{
			xml    = xmlDoc.CreateElement ("Point");
			Number         = iNumber;
			Description    = sDescription;
			RawDescription = sRawDescription;
			Drawing        = sDrawing;
			Name           = sName;
		}
        public PointInfo(ref XmlDocument xmlDoc, uint iNumber, string sName, string sRawDescription, 
            string sDescription, string sStyle, string sLabelStyle, string sLayer, string sDrawing)
        {
            xml = xmlDoc.CreateElement("Point");
            Name = sName;
            Description = sDescription;
            Style = sStyle;
            LabelStyle = sLabelStyle;
            Drawing = sDrawing;
            Number = iNumber;
            RawDescription = sRawDescription;
            Layer = sLayer;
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
                // Point number 1001 is written as "1001". Because the type is uint, negative
                // numbers cannot be stored.
                xml.SetAttribute ("Number", XmlConvert.ToString (m_iNumber));
            }
        }
        public string RawDescription
        {
            get
            {
                return m_sRawDescription;
            }
            set
            {
                m_sRawDescription = value;
                xml.SetAttribute ("RawDescription", m_sRawDescription);
            }
        }
        public string LabelStyle
        {
            get
            {
                return m_sLabelStyle;
            }
            set
            {
                m_sLabelStyle = value;
                xml.SetAttribute ("LabelStyle", m_sLabelStyle);
            }
        }
        public bool IsSurveyPoint
        {
            get
            {
                return m_bIsSurveyPoint;
            }
            set
            {
                m_bIsSurveyPoint = value;
                xml.SetAttribute ("IsSurveyPoint", XmlConvert.ToString (m_bIsSurveyPoint));
            }
        }
	}// public class PointInfo : BaseInfo
}
