/*
 * Builds a Profile element, fills the inherited descriptive and reference members, and adds a Type
 * string that reaches the Type attribute only when set after construction.
 */
using System;
using System.Xml;

namespace ProjectSummaryInfo
{
	public class ProfileInfo : BaseInfo
	{
        private string m_sType = "";

        public ProfileInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, string sDrawing)
        {
            xml = xmlDoc.CreateElement ("Profile");
            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
            IsReference = bIsReference;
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
                // No constructor assigns Type, so the attribute exists only after this setter
                // runs.
                xml.SetAttribute ("Type", m_sType);
            }
        }
	}// public class ProfileInfo : BaseInfo
}
