/*
 * Builds an Intersection element from the given document, then assigns the inherited Name,
 * Description, Style and Drawing members from the four string arguments.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class IntersectionInfo : BaseInfo
    {
        public IntersectionInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing)
        {
            xml         = xmlDoc.CreateElement ("Intersection");
            Name        = sName;
            Description = sDescription;
            Style       = sStyle;
            Drawing     = sDrawing;
        }
    }
}
