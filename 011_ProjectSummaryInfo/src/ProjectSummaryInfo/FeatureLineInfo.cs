/*
 * Creates a FeatureLine element, then assigns the inherited Name, Description, Style and Drawing
 * members from the four string arguments, in that order.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class FeatureLineInfo : BaseInfo
    {
        public FeatureLineInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing)
        {
            xml         = xmlDoc.CreateElement ("FeatureLine");
            Name        = sName;
            Description = sDescription;
            Style       = sStyle;
            Drawing     = sDrawing;
        }
    }
}
