/*
 * Creates a PointCloud element, then assigns the inherited Name, Description, Style, Layer and
 * Drawing members from the constructor's string arguments, in that order.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
    public class PointCloudInfo : BaseInfo
    {
        public PointCloudInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sLayer, string sDrawing)
        {
            xml         = xmlDoc.CreateElement ("PointCloud");
            Name        = sName;
            Description = sDescription;
            Style       = sStyle;
            Layer       = sLayer;
            Drawing     = sDrawing;
        }
    }
}
