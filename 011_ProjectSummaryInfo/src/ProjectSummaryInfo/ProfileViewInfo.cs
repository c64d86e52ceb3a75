/*
 * Creates a ProfileView element, then assigns the inherited name, description, style, drawing and
 * reference flag from the constructor arguments. It adds no members of its own.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class ProfileViewInfo : BaseInfo
	{
        public ProfileViewInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, string sDrawing)
        {
            xml = xmlDoc.CreateElement ("ProfileView");
            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
            IsReference = bIsReference;
        }
    }
}
