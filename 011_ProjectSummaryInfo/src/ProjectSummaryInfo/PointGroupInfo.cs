/*
 * Describes a point group as a PointGroup element and extends PointInfo with a point count, an
 * elevation, override flags, query text and an up-to-date flag. Each value is stored in a field
 * and copied into an attribute when set. Every constructor implicitly runs the empty PointInfo()
 * constructor, so no Point element is made, and then creates the PointGroup element before any
 * setter writes to it. The larger constructors also use the inherited LabelStyle and
 * RawDescription setters, so those attributes land on the PointGroup element too. Numbers and
 * booleans pass through XmlConvert, which gives culture-independent text.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class PointGroupInfo : PointInfo
	{
        /// <summary>
        /// Defaults are never written: an attribute such as QueryText is absent until its setter
        /// runs, and no constructor here sets QueryText.
        /// </summary>
        private int m_iCount = 0;
        private double m_dElevation = 0.0;
        private string m_sQueryText = "";
        private bool m_bIsUpToDate = false;
        private bool m_bOverrideElevation = false;
        private bool m_bOverridePointLabelStyle = false;
        private bool m_bOverridePointStyle = false;
        private bool m_bOverrideRawDescription = false;
		/// <summary>
		/// Creates only the element and leaves every attribute to later setter calls.
		/// </summary>
		public PointGroupInfo (ref XmlDocument xmlDoc)
		{
			xml    = xmlDoc.CreateElement ("PointGroup");
		}
		/// <summary>
		/// Sets Count alongside the descriptive members but leaves elevation, label style, raw
		/// description and every flag unwritten.
		/// </summary>
		public PointGroupInfo (ref XmlDocument xmlDoc, string sName, int iCount, string sDescription, string sStyle, string sDrawing)
		{
			xml    = xmlDoc.CreateElement ("PointGroup");
			Name        = sName;
			Count       = iCount;
			Description = sDescription;
			Style       = sStyle;
			Drawing     = sDrawing;
		}
        public PointGroupInfo(ref XmlDocument xmlDoc, string sName, int iCount, string sDescription, 
            string sStyle, string sLabelStyle, string sRawDescription, string sDrawing, 
            double dElevation, bool bOverrideElevation, bool bOverridePointStyle, bool bOverridePointLabelStyle, bool bOverrideRawDescription)
        {
            xml = xmlDoc.CreateElement("PointGroup");
            Name = sName;
            Count = iCount;
            Description = sDescription;
            Style = sStyle;
            LabelStyle = sLabelStyle;
            RawDescription = sRawDescription;
            Drawing = sDrawing;
            Elevation = dElevation;
            OverrideElevation = bOverrideElevation;
            OverridePointStyle = bOverridePointStyle;
            OverridePointLabelStyle = bOverridePointLabelStyle;
            OverrideRawDescription = bOverrideRawDescription;
        }
        /// <summary>
        /// Same as the previous constructor except that it also writes IsUpToDate. The bool comes
        /// second, before the count, so callers must match this order.
        /// </summary>
        public PointGroupInfo(ref XmlDocument xmlDoc, string sName, bool bIsUpToDate, int iCount, string sDescription, string sStyle, string sLabelStyle, string sRawDescription,
            string sDrawing, double dElevation, bool bOverrideElevation, bool bOverridePointStyle, bool bOverridePointLabelStyle, bool bOverrideRawDescription)
        {
            xml = xmlDoc.CreateElement("PointGroup");
            Name = sName;
            IsUpToDate = bIsUpToDate;
            Count = iCount;
            Description = sDescription;
            Style = sStyle;
            LabelStyle = sLabelStyle;
            RawDescription = sRawDescription;
            Drawing = sDrawing;
            Elevation = dElevation;
            OverrideElevation = bOverrideElevation;
            OverridePointStyle = bOverridePointStyle;
            OverridePointLabelStyle = bOverridePointLabelStyle;
            OverrideRawDescription = bOverrideRawDescription;
        }
        public int Count
        {
            get
            {
                return m_iCount;
            }
            set
            {
                m_iCount = value;
                // A negative count is accepted unchanged; XmlConvert renders -1 as "-1" and 250 as
                // "250".
                xml.SetAttribute ("Count", XmlConvert.ToString (m_iCount));
            }
        }
        public double Elevation
        {
            get
            {
                return m_dElevation;
            }
            set
            {
                m_dElevation = value;
                // XmlConvert formats doubles with the invariant culture and round-trip precision,
                // so 12.5 is written as "12.5" even where a comma is the decimal separator.
                xml.SetAttribute("Elevation", XmlConvert.ToString(m_dElevation));
            }
        }
        public bool OverrideElevation
        {
            get
            {
                return m_bOverrideElevation;
            }
            set
            {
                m_bOverrideElevation = value;
                // Booleans become lowercase "true" or "false" through XmlConvert.
                xml.SetAttribute("OverrideElevation", XmlConvert.ToString(m_bOverrideElevation));
            }
        }
        public bool OverridePointLabelStyle
        {
            get
            {
                return m_bOverridePointLabelStyle;
            }
            set
            {
                m_bOverridePointLabelStyle = value;
                xml.SetAttribute("OverridePointLabelStyle", XmlConvert.ToString(m_bOverridePointLabelStyle));
            }
        }
        public bool OverridePointStyle
        {
            get
            {
                return m_bOverridePointStyle;
            }
            set
            {
                m_bOverridePointStyle = value;
                xml.SetAttribute("OverridePointStyle", XmlConvert.ToString(m_bOverridePointStyle));
            }
        }
        public bool OverrideRawDescription
        {
            get
            {
                return m_bOverrideRawDescription;
            }
            set
            {
                m_bOverrideRawDescription = value;
                xml.SetAttribute("OverrideRawDescription", XmlConvert.ToString(m_bOverrideRawDescription));
            }
        }
        public string QueryText
        {
            get
            {
                return m_sQueryText;
            }
            set
            {
                m_sQueryText = value;
                xml.SetAttribute ("QueryText", m_sQueryText);
            }
        }
        public bool IsUpToDate
        {
            get
            {
                return m_bIsUpToDate;
            }
            set
            {
                m_bIsUpToDate = value;
                // IsUpToDate is written only when set, so groups built without it carry no
                // IsUpToDate attribute.
                xml.SetAttribute("IsUpToDate", XmlConvert.ToString(m_bIsUpToDate));
            }
        }
	}// public class PointGroupInfo : PointInfo
}
