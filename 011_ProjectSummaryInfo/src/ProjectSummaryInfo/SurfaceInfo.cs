/*
 * Wraps a surface's summary data in a "Surface" XML element made from the caller's document. The
 * constructor sets the shared base fields, and the surface type is added as an attribute only when
 * it is assigned.
 */
using System;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using System.Xml;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using acApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace ProjectSummaryInfo
{
    public class SurfaceInfo : BaseInfo
    {
        #region Fields

        private string m_sType = "";

        #endregion Fields

        #region Constructors

        public SurfaceInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, string sDrawing)
        {
            xml = xmlDoc.CreateElement("Surface");

            Name = sName;
            Description = sDescription;
            Style = sStyle;
            Drawing = sDrawing;
            IsReference = bIsReference;
        }

        #endregion Constructors

        #region Properties

        public string Type
        {
            get { return m_sType; }
            // Writes the value to the "SurfaceType" attribute, so xml must already exist when Type
            // is set. An empty string still produces the attribute, with an empty value.
            set { m_sType = value; xml.SetAttribute("SurfaceType", m_sType); }
        }

        #endregion Properties
    }
}
