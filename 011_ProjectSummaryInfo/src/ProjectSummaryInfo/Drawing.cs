/*
 * Builds the XML summary of one drawing as a Drawing element with fixed child containers for
 * points, surfaces, alignments, corridors, pipe networks, survey data and other collections. Each
 * list property's setter stores the list and rebuilds its container from the items' own xml
 * elements. The scalar and unit properties write straight to attributes on the Drawing element.
 * getUnitInfo reads the active Civil document's unit settings and maps their integer codes to
 * readable names through those unit properties. removeEmptyXmlNodes must run after all lists are
 * assigned: it detaches every container whose list is empty, and a later setter would fill a
 * detached element.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;

namespace ProjectSummaryInfo
{
    /// <summary>
    /// Holds one list per object kind next to the XmlElement that renders it. The lists are what
    /// removeEmptyXmlNodes and AlignmentCount count, and the elements are what the caller
    /// serializes, so the two agree only when lists are assigned through the setters.
    /// </summary>
    public class Drawing
    {
        /// <summary>
        /// Set only by getUnitInfo, to the document that is active at call time, and not read
        /// anywhere else in this class. Units therefore come from whichever document is active when
        /// getUnitInfo runs, not from the document this object was built for.
        /// </summary>
        private Autodesk.Civil.ApplicationServices.CivilDocument m_cvDoc;
        /// <summary>
        /// Name, CoordinateZone and DrawingUnits keep a field copy and also mirror it into an
        /// attribute. Their getters return an empty string until first set, which matches the
        /// attribute being absent.
        /// </summary>
        private string m_sName = "";
        private string m_sCoordinateZone = "";
        private string m_sDrawingUnits = "";
        /// <summary>
        /// Cache for AlignmentCount. The getter overwrites it with the sum of the four alignment
        /// list counts on every read, so a value stored through the setter lasts only until the
        /// next get.
        /// </summary>
        private int m_iAlignmentCount = 0;
        /// <summary>
        /// Each list starts empty, not null, so removeEmptyXmlNodes can read Count on a kind that
        /// was never assigned and will drop that kind's container. The setters replace these
        /// references outright. Items added to a list obtained through a getter are counted but
        /// never reach the XML.
        /// </summary>
        private List<DrawingCustomPropertyInfo> m_customProperties = new List<DrawingCustomPropertyInfo>();
        private List<ExternalReferenceInfo> m_xrefs = new List<ExternalReferenceInfo>();
        private List<PointInfo> m_points = new List<PointInfo>();
        private List<PointGroupInfo> m_pointgroups = new List<PointGroupInfo>();
        private List<SiteInfo> m_sites = new List<SiteInfo>();
        private List<CenterlineAlignmentInfo> m_clAlignments = new List<CenterlineAlignmentInfo>();
        private List<OffsetAlignmentInfo> m_offsetAlignments = new List<OffsetAlignmentInfo>();
        private List<CurbReturnAlignmentInfo> m_curbReturnAlignments = new List<CurbReturnAlignmentInfo>();
        private List<MiscellaneousAlignmentInfo> m_miscAlignments = new List<MiscellaneousAlignmentInfo>();
        private List<CorridorInfo> m_corridors = new List<CorridorInfo>();
        private List<IntersectionInfo> m_intersections = new List<IntersectionInfo>();
        private List<SurfaceInfo> m_surfaces = new List<SurfaceInfo>();
        private List<PipeNetworkInfo> m_pipeNetworks = new List<PipeNetworkInfo>();
        private List<AssemblyInfo> m_assemblies = new List<AssemblyInfo>();
        private List<SubassemblyInfo> m_subassemblies = new List<SubassemblyInfo>();
        private List<SurveyFigureInfo> m_surveyFigures = new List<SurveyFigureInfo>();
        private List<SurveyNetworkInfo> m_surveyNetworks = new List<SurveyNetworkInfo>();
        private List<CatchmentInfo> m_catchments = new List<CatchmentInfo>();
        private List<ViewFrameGroupInfo> m_viewFrameGroups = new List<ViewFrameGroupInfo>();
        private List<PointCloudInfo> m_pointClouds = new List<PointCloudInfo>();

        /// <summary>
        /// Root element returned by the xml property. It is created by the XmlDocument passed to
        /// the constructor but is not attached to that document here.
        /// </summary>
        private XmlElement m_xe;
        /// <summary>
        /// One container per collection. Each is created once in the constructor and kept for the
        /// object's lifetime, even after removeEmptyXmlNodes detaches it from m_xe.
        /// </summary>
        private XmlElement m_xeCustomProperties;
        private XmlElement m_xeXrefs;
        private XmlElement m_xePoints;
        private XmlElement m_xePointGroups;
        private XmlElement m_xeSites;
        private XmlElement m_xeCatchments;
        /// <summary>
        /// Holds the four alignment containers instead of sitting beside them under m_xe, which is
        /// why removeEmptyXmlNodes prunes alignments at two levels.
        /// </summary>
        private XmlElement m_xeAlignments;
        private XmlElement m_xeCenterlineAlignments;
        private XmlElement m_xeOffsetAlignments;
        private XmlElement m_xeCurbReturnAlignments;
        private XmlElement m_xeMiscellaneousAlignments;
        private XmlElement m_xeCorridors;
        private XmlElement m_xeIntersections;
        private XmlElement m_xeSurfaces;
        private XmlElement m_xePipeNetworks;
        private XmlElement m_xeAssemblies;
        private XmlElement m_xeSubassemblies;
        private XmlElement m_xeSurveyFigures;
        private XmlElement m_xeSurveyNetworks;
		private XmlElement m_xeViewFrameGroups;
		private XmlElement m_xePointClouds;
		
        /// <summary>
        /// Constructor
        /// </summary>
        public Drawing(ref XmlDocument xmlDoc)
        {
            // All elements are created from the same XmlDocument. The item xml elements appended
            // later by the setters must come from that document too, because AppendChild rejects a
            // node created by a different document with an ArgumentException.
            m_xe = xmlDoc.CreateElement("Drawing");
            m_xeCustomProperties = xmlDoc.CreateElement("CustomProperties");
            // The append order here fixes the order of sections in the output: custom properties,
            // external references, points, point groups, point clouds, surfaces, alignments,
            // sites, catchments, corridors, intersections, pipe networks, assemblies,
            // subassemblies, survey networks, survey figures, view frame groups. Setters only
            // rewrite children inside a container, so calling them in another order does not
            // change this layout.
            m_xe.AppendChild(m_xeCustomProperties);
            m_xeXrefs = xmlDoc.CreateElement("ExternalReferences");
            m_xe.AppendChild(m_xeXrefs);
            m_xePoints = xmlDoc.CreateElement("Points");
            m_xe.AppendChild(m_xePoints);
            m_xePointGroups = xmlDoc.CreateElement("PointGroups");
            m_xe.AppendChild(m_xePointGroups);
			m_xePointClouds = xmlDoc.CreateElement("PointClouds");
			m_xe.AppendChild(m_xePointClouds);
			m_xeSurfaces = xmlDoc.CreateElement("Surfaces");
			m_xe.AppendChild(m_xeSurfaces);
            m_xeAlignments = xmlDoc.CreateElement("Alignments");
            // The four alignment kinds are created and appended under Alignments in the order
            // centerline, offset, curb return, miscellaneous before Alignments itself joins m_xe.
            m_xeCenterlineAlignments = xmlDoc.CreateElement("CenterlineAlignments");
            m_xeOffsetAlignments = xmlDoc.CreateElement("OffsetAlignments");
            m_xeCurbReturnAlignments = xmlDoc.CreateElement("CurbReturnAlignments");
            m_xeMiscellaneousAlignments = xmlDoc.CreateElement("MiscellaneousAlignments");
            m_xeAlignments.AppendChild(m_xeCenterlineAlignments);
            m_xeAlignments.AppendChild(m_xeOffsetAlignments);
            m_xeAlignments.AppendChild(m_xeCurbReturnAlignments);
            m_xeAlignments.AppendChild(m_xeMiscellaneousAlignments);
            m_xe.AppendChild(m_xeAlignments);
            m_xeSites = xmlDoc.CreateElement("Sites");
            m_xe.AppendChild(m_xeSites);
            m_xeCatchments = xmlDoc.CreateElement("Catchments");
            m_xe.AppendChild(m_xeCatchments);
            m_xeCorridors = xmlDoc.CreateElement("Corridors");
            m_xe.AppendChild(m_xeCorridors);
            m_xeIntersections = xmlDoc.CreateElement("Intersections");
            m_xe.AppendChild(m_xeIntersections);            
            m_xePipeNetworks = xmlDoc.CreateElement("PipeNetworks");
            m_xe.AppendChild(m_xePipeNetworks);            
            m_xeAssemblies = xmlDoc.CreateElement("Assemblies");
            m_xe.AppendChild(m_xeAssemblies);
            m_xeSubassemblies = xmlDoc.CreateElement("Subassemblies");
            m_xe.AppendChild(m_xeSubassemblies);
            m_xeSurveyNetworks = xmlDoc.CreateElement("SurveyNetworks");
            m_xe.AppendChild(m_xeSurveyNetworks);
            m_xeSurveyFigures = xmlDoc.CreateElement("SurveyFigures");
            m_xe.AppendChild(m_xeSurveyFigures);
            m_xeViewFrameGroups = xmlDoc.CreateElement("ViewFrameGroups");
            m_xe.AppendChild(m_xeViewFrameGroups);            
        }

        /// <summary>
        /// This removes all the empty nodes before writing the
        /// XML to the file.
        /// </summary>
        public void removeEmptyXmlNodes()
        {
            // Prunes by list count, not by XML content: a container is removed when its backing
            // list has zero items, whether or not the list was ever assigned. Calling it twice
            // does no harm, because removing a node that is no longer a child throws and each
            // removal swallows that. The outer catch keeps any other failure from reaching the
            // caller and leaves the tree partly pruned.
            try
            {
                // Alignment kinds are pruned first so that the ChildNodes test on m_xeAlignments
                // below sees only the kinds that still have items.
                if (m_clAlignments.Count == 0)
                {
                    try
                    {
                        // The inner try lets this one step fail on its own, for example on a
                        // second call when the container is already detached, without skipping the
                        // checks that follow.
                        m_xeAlignments.RemoveChild(m_xeCenterlineAlignments);
                    }
                    catch { }
                }
                if (m_curbReturnAlignments.Count == 0)
                {
                    try
                    {
                        m_xeAlignments.RemoveChild(m_xeCurbReturnAlignments);
                    }
                    catch { }
                }
                if (m_miscAlignments.Count == 0)
                {
                    try
                    {
                        m_xeAlignments.RemoveChild(m_xeMiscellaneousAlignments);
                    }
                    catch { }
                }
                if (m_offsetAlignments.Count == 0)
                {
                    try
                    {
                        m_xeAlignments.RemoveChild(m_xeOffsetAlignments);
                    }
                    catch { }
                }
                // Example: with three centerline, zero offset, zero curb return and two
                // miscellaneous alignments, the offset and curb return containers have just been
                // removed. Two children remain and the else branch runs. With all four lists empty
                // no children remain, and the whole Alignments section is dropped.
                if (m_xeAlignments.ChildNodes.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeAlignments);
                    }
                    catch { }
                }
                else
                {
                    // The Alignments total is written only here, so it is missing from the XML if
                    // this method is never called. For the example above the sum reads 3 + 0 + 2 +
                    // 0 = 5, while each kind's own container keeps the Count its setter wrote.
                    int count = m_clAlignments.Count + m_curbReturnAlignments.Count + m_miscAlignments.Count + m_offsetAlignments.Count;
                    m_xeAlignments.SetAttribute("Count", count.ToString());                    
                }
                // The remaining sections sit directly under m_xe and are each dropped on their
                // own. A list assigned as empty still had Count="0" written by its setter, but its
                // whole container is removed here.
                if (m_assemblies.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeAssemblies);
                    }
                    catch { }
                }
                if (m_corridors.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeCorridors);
                    }
                    catch { }
                }
                if (m_intersections.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeIntersections);
                    }
                    catch { }
                }
                if (m_pipeNetworks.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xePipeNetworks);
                    }
                    catch { }
                }
                if (m_pointgroups.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xePointGroups); 
                    }
                    catch { }
                }
                if (m_points.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xePoints); 
                    }
                    catch { }
                }
                if (m_sites.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeSites); 
                    }
                    catch { }
                }
                if (m_catchments.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeCatchments); 
                    }
                    catch { }
                }
                if (m_subassemblies.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeSubassemblies); 
                    }
                    catch { }
                }
                if (m_surfaces.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeSurfaces);
                    }
                    catch { }
                }
                if (m_surveyFigures.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeSurveyFigures); 
                    }
                    catch { }
                }
                if (m_surveyNetworks.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeSurveyNetworks); 
                    }
                    catch { }
                }
				if (m_viewFrameGroups.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeViewFrameGroups);
                    }
                    catch { }
				}
				if (m_pointClouds.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xePointClouds);
                    }
                    catch { }
                }
                // Custom properties and external references are checked last. Every check is
                // independent, so the order among these top-level sections does not change the
                // result.
                if (m_customProperties.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeCustomProperties);
                    }
                    catch
                    { }
                }
                if (m_xrefs.Count == 0)
                {
                    try
                    {
                        m_xe.RemoveChild(m_xeXrefs);
                    }
                    catch { }
                }
            }
            catch { }
        }

        /// <summary>
        /// The XML for this object.
        /// </summary>
        public XmlElement xml
        {
            // Returns the root element itself, not a copy. The caller appends it into its document
            // to include this drawing, and later setter calls still change what that tree
            // contains.
            get { return m_xe; }
        }

        /// <summary>
        /// The drawing file name.
        /// </summary>
        public string Name
        {
            get { return m_sName; }
            set 
            { 
                // Each set overwrites both the field and the Name attribute, so the two stay equal
                // as long as changes go through this property.
                m_sName = value;
                m_xe.SetAttribute("Name", m_sName);
            }
        }

        /// <summary>
        /// The drawing coordinate zone.
        /// </summary>
        public string CoordinateZone
        {
            get { return m_sCoordinateZone; }
            set 
            { 
                m_sCoordinateZone = value;
                // getUnitInfo sets this from the coordinate system code before it reads any unit.
                m_xe.SetAttribute("CoordinateZone", m_sCoordinateZone);
            }
        }

        /// <summary>
        /// The drawing units.
        /// </summary>
        public string DrawingUnits
        {
            get { return m_sDrawingUnits; }
            set
            {
                m_sDrawingUnits = value;
                // getUnitInfo writes only "Meter" or "Feet" here. For any other drawing unit code
                // this keeps its empty string and no DrawingUnits attribute is written.
                m_xe.SetAttribute("DrawingUnits", m_sDrawingUnits);
            }
        }

        /// <summary>
        /// The drawing angular units.
        /// </summary>
        public string AngularUnits
        {
            get 
            {
                // Unlike Name, the unit properties keep no field: the attribute on the root
                // element is their only storage. A value written to xml directly is read back here
                // too, and an unset unit reads as String.Empty.
                if (xml.HasAttribute("AngularUnits")) { return xml.GetAttribute("AngularUnits"); }
                else { return String.Empty; }
            }
            set 
            {
                // Setting the same unit twice replaces the attribute value; it does not add a
                // second attribute.
                xml.SetAttribute("AngularUnits", value);
            }
        }

        /// <summary>
        /// The drawing angle unit.
        /// </summary>
        public string AngleUnit
        {
            get
            {
                if (xml.HasAttribute("AngleUnit")) { return xml.GetAttribute("AngleUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("AngleUnit", value);
            }
        }

        /// <summary>
        /// The drawing direction unit.
        /// </summary>
        public string DirectionUnit
        {
            get
            {
                if (xml.HasAttribute("DirectionUnit")) { return xml.GetAttribute("DirectionUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("DirectionUnit", value);
            }
        }

        /// <summary>
        /// The drawing direction measurement type.
        /// </summary>
        public string DirectionMeasurementType
        {
            get
            {
                // getUnitInfo fills this from three measurement type codes. Any other code leaves
                // the attribute absent, and this getter then returns String.Empty.
                if (xml.HasAttribute("DirectionMeasurementType")) { return xml.GetAttribute("DirectionMeasurementType"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("DirectionMeasurementType", value);
            }
        }

        /// <summary>
        /// The drawing distance unit.
        /// </summary>
        public string DistanceUnit
        {
            get
            {
                if (xml.HasAttribute("DistanceUnit")) { return xml.GetAttribute("DistanceUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("DistanceUnit", value);
            }
        }

        /// <summary>
        /// The drawing coordinate unit.
        /// </summary>
        public string CoordinateUnit
        {
            get
            {
                if (xml.HasAttribute("CoordinateUnit")) { return xml.GetAttribute("CoordinateUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("CoordinateUnit", value);
            }
        }

        /// <summary>
        /// The drawing area unit.
        /// </summary>
        public string AreaUnit
        {
            get
            {
                if (xml.HasAttribute("AreaUnit")) { return xml.GetAttribute("AreaUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("AreaUnit", value);
            }
        }

        /// <summary>
        /// The drawing time units.
        /// </summary>
        public string TimeUnit
        {
            get
            {
                if (xml.HasAttribute("TimeUnit")) { return xml.GetAttribute("TimeUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("TimeUnit", value);
            }
        }

        /// <summary>
        /// The drawing dimension unit.
        /// </summary>
        public string DimensionUnit
        {
            get
            {
                if (xml.HasAttribute("DimensionUnit")) { return xml.GetAttribute("DimensionUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("DimensionUnit", value);
            }
        }

        /// <summary>
        /// The drawing elevation unit.
        /// </summary>
        public string ElevationUnit
        {
            get
            {
                if (xml.HasAttribute("ElevationUnit")) { return xml.GetAttribute("ElevationUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("ElevationUnit", value);
            }
        }

        /// <summary>
        /// The drawing volume unit.
        /// </summary>
        public string VolumeUnit
        {
            get
            {
                if (xml.HasAttribute("VolumeUnit")) { return xml.GetAttribute("VolumeUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("VolumeUnit", value);
            }
        }

        /// <summary>
        /// The drawing speed unit.
        /// </summary>
        public string SpeedUnit
        {
            get
            {
                if (xml.HasAttribute("SpeedUnit")) { return xml.GetAttribute("SpeedUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("SpeedUnit", value);
            }
        }

        /// <summary>
        /// The drawing format for "Latitude Longitude" values.
        /// </summary>
        public string LatLongUnit
        {
            get
            {
                if (xml.HasAttribute("LatLongUnit")) { return xml.GetAttribute("LatLongUnit"); }
                else { return String.Empty; }
            }
            set
            {
                xml.SetAttribute("LatLongUnit", value);
            }
        }

		/// <summary>
		/// The drawing format for station values.
		/// </summary>
		public string StationUnit
		{
			get
			{
				// StationUnit, ElevationUnit, DimensionUnit, CoordinateUnit and DistanceUnit all
				// get their names from the same nine linear codes in getUnitInfo, so they share
				// one vocabulary such as "foot" or "meter".
				if (xml.HasAttribute("StationUnit")) { return xml.GetAttribute("StationUnit"); }
				else { return String.Empty; }
			}
			set
			{
				xml.SetAttribute("StationUnit", value);
			}
		}

		/// <summary>
		/// The drawing acceleration unit.
		/// </summary>
		public string AccelerationUnit
		{
			get
			{
				if (xml.HasAttribute("AccelerationUnit")) { return xml.GetAttribute("AccelerationUnit"); }
				else { return String.Empty; }
			}
			set
			{
				xml.SetAttribute("AccelerationUnit", value);
			}
		}

		/// <summary>
		/// The drawing pressure unit.
		/// </summary>
		public string PressureUnit
		{
			get
			{
				if (xml.HasAttribute("PressureUnit")) { return xml.GetAttribute("PressureUnit"); }
				else { return String.Empty; }
			}
			set
			{
				xml.SetAttribute("PressureUnit", value);
			}
		}


		/// <summary>
		/// The drawing imperial to metric conversion.
		/// </summary>
		public string ImperialToMetricConversion
		{
			get
			{
				// Holds the label chosen in getUnitInfo for one of its two recognized conversion
				// codes; the label includes quote and apostrophe characters, which XML escaping
				// handles on output.
				if (xml.HasAttribute("ImperialToMetricConversion")) { return xml.GetAttribute("ImperialToMetricConversion"); }
				else { return String.Empty; }
			}
			set
			{
				xml.SetAttribute("ImperialToMetricConversion", value);
			}
		}


		/// <summary>
		/// The number of alignments.
		/// </summary>
		public int AlignmentCount
        {
            // Recomputed from the four alignment lists on every read: for example 3 centerline, 0
            // curb return, 2 miscellaneous and 0 offset give 5. Items added to those lists through
            // their getters are counted here even though they are not in the XML.
            get { m_iAlignmentCount = m_clAlignments.Count + m_curbReturnAlignments.Count + m_miscAlignments.Count + m_offsetAlignments.Count; return m_iAlignmentCount; }
            set
            {
                m_iAlignmentCount = value;
                m_xe.SetAttribute("Count", m_iAlignmentCount.ToString());
            }
        }

        /// <summary>
        /// A list of custom property objects for the drawing.
        /// </summary>
        public List<DrawingCustomPropertyInfo> CustomProperties
        {
            get { return m_customProperties; }
            set
            {
                // Takes the caller's list as the backing list, so later changes made through
                // either reference alter what the counts see. The XML changes only when this
                // setter runs.
                m_customProperties = value;
                // Count reflects the list at the moment of assignment. A null value throws a
                // NullReferenceException here, after the field has already been replaced.
                m_xeCustomProperties.SetAttribute("Count", m_customProperties.Count.ToString());
                // Removes every existing child before appending, so assigning twice replaces the
                // items instead of duplicating them. The loop reads FirstChild again after each
                // removal rather than walking a node list that shrinks as it runs.
                XmlNode xn = m_xeCustomProperties.FirstChild;
                while (xn != null)
                {
                    m_xeCustomProperties.RemoveChild(xn);
                    xn = m_xeCustomProperties.FirstChild;
                }
                // Appends each item's xml in list order. If one of those elements already has
                // another parent, AppendChild moves it here rather than copying it.
                for (int i = 0; i < m_customProperties.Count; i++)
                {
                    m_xeCustomProperties.AppendChild(m_customProperties[i].xml);
                }
            }
        }                

        /// <summary>
        /// A list of xref objects for the drawing.
        /// </summary>
        public List<ExternalReferenceInfo> Xrefs
        {
            get { return m_xrefs; }
            set
            {
                m_xrefs = value;
                // Same rebuild as CustomProperties: with two external references the container
                // ends with Count="2" and exactly two children, whatever it held before.
                m_xeXrefs.SetAttribute("Count", m_xrefs.Count.ToString());
                XmlNode xn = m_xeXrefs.FirstChild;
                while (xn != null)
                {
                    m_xeXrefs.RemoveChild(xn);
                    xn = m_xeXrefs.FirstChild;
                }
                for (int i = 0; i < m_xrefs.Count; i++)
                {
                    m_xeXrefs.AppendChild(m_xrefs[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of point objects for the drawing.
        /// </summary>
        public List<PointInfo> Points
        {
            get { return m_points; }
            set
            {
                m_points = value;
                // Example: assigning three points and then two leaves Count="2" and only the two
                // new point elements, because the clearing loop below empties the container first.
                m_xePoints.SetAttribute("Count", m_points.Count.ToString());
                XmlNode xn = m_xePoints.FirstChild;
                while (xn != null)
                {
                    m_xePoints.RemoveChild(xn);
                    xn = m_xePoints.FirstChild;
                }
                for (int i = 0; i < m_points.Count; i++)
                {
                    m_xePoints.AppendChild(m_points[i].xml);
                }
            }
        }
        
        /// <summary>
        /// A list of point group objects for the drawing.
        /// </summary>
        public List<PointGroupInfo> PointGroups
        {
            get { return m_pointgroups; }
            set
            {
                m_pointgroups = value;
                // An empty list writes Count="0" and leaves no children. removeEmptyXmlNodes later
                // drops this container because the list count is zero.
                m_xePointGroups.SetAttribute("Count", m_pointgroups.Count.ToString());
                XmlNode xn = m_xePointGroups.FirstChild;
                while (xn != null)
                {
                    m_xePointGroups.RemoveChild(xn);
                    xn = m_xePointGroups.FirstChild;
                }
                for (int i = 0; i < m_pointgroups.Count; i++)
                {
                    m_xePointGroups.AppendChild(m_pointgroups[i].xml);
                }
            }
        }

		/// <summary>
		/// A list of point cloud objects for the drawing.
		/// </summary>
		public List<PointCloudInfo> PointClouds
		{
			get { return m_pointClouds; }
			set
			{
				m_pointClouds = value;
				// Point clouds follow point groups in the layout fixed by the constructor, no
				// matter when this setter runs.
				m_xePointClouds.SetAttribute("Count", m_pointClouds.Count.ToString());
				XmlNode xn = m_xePointClouds.FirstChild;
				while (xn != null)
				{
					m_xePointClouds.RemoveChild(xn);
					xn = m_xePointClouds.FirstChild;
				}
				for (int i = 0; i < m_pointClouds.Count; i++)
				{
					m_xePointClouds.AppendChild(m_pointClouds[i].xml);
				}
			}
		}

		/// <summary>
		/// A list of site objects for the drawing.
		/// </summary>
		public List<SiteInfo> Sites
        {
            get { return m_sites; }
            set
            {
                m_sites = value;
                // Count is written before any child is appended. If appending an item throws, the
                // items before it stay appended while Count already shows the full list length.
                m_xeSites.SetAttribute("Count", m_sites.Count.ToString());
                XmlNode xn = m_xeSites.FirstChild;
                while (xn != null)
                {
                    m_xeSites.RemoveChild(xn);
                    xn = m_xeSites.FirstChild;
                }
                for (int i = 0; i < m_sites.Count; i++)
                {
                    m_xeSites.AppendChild(m_sites[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of catchment objects for the drawing.
        /// </summary>
        public List<CatchmentInfo> Catchments
        {
            get { return m_catchments; }
            set
            {
                m_catchments = value;
                // removeEmptyXmlNodes decides whether to keep this section by this list's Count
                // alone, not by how many children were appended.
                m_xeCatchments.SetAttribute("Count", m_catchments.Count.ToString());
                XmlNode xn = m_xeCatchments.FirstChild;
                while (xn != null)
                {
                    m_xeCatchments.RemoveChild(xn);
                    xn = m_xeCatchments.FirstChild;
                }
                for (int i = 0; i < m_catchments.Count; i++)
                {
                    m_xeCatchments.AppendChild(m_catchments[i].xml);
                }
            }
        }               
       
        /// <summary>
        /// A list of centerline alignment objects for the drawing.
        /// </summary>
        public List<CenterlineAlignmentInfo> CenterlineAlignments
        {
            get { return m_clAlignments; }
            set
            {
                m_clAlignments = value;
                // This Count covers only centerline alignments. The combined Count on Alignments
                // is written only by removeEmptyXmlNodes from all four lists.
                m_xeCenterlineAlignments.SetAttribute("Count", m_clAlignments.Count.ToString());
                XmlNode xn = m_xeCenterlineAlignments.FirstChild;
                while (xn != null)
                {
                    m_xeCenterlineAlignments.RemoveChild(xn);
                    xn = m_xeCenterlineAlignments.FirstChild;
                }
                for (int i = 0; i < m_clAlignments.Count; i++)
                {
                    m_xeCenterlineAlignments.AppendChild(m_clAlignments[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of offset alignment objects for the drawing.
        /// </summary>
        public List<OffsetAlignmentInfo> OffsetAlignments
        {
            get { return m_offsetAlignments; }
            set
            {
                m_offsetAlignments = value;
                // Offset alignments fill the second slot inside Alignments, after centerline, as
                // the constructor appended them.
                m_xeOffsetAlignments.SetAttribute("Count", m_offsetAlignments.Count.ToString());
                XmlNode xn = m_xeOffsetAlignments.FirstChild;
                while (xn != null)
                {
                    m_xeOffsetAlignments.RemoveChild(xn);
                    xn = m_xeOffsetAlignments.FirstChild;
                }
                for (int i = 0; i < m_offsetAlignments.Count; i++)
                {
                    m_xeOffsetAlignments.AppendChild(m_offsetAlignments[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of curb return alignment objects for the drawing.
        /// </summary>
        public List<CurbReturnAlignmentInfo> CurbReturnAlignments
        {
            get { return m_curbReturnAlignments; }
            set
            {
                m_curbReturnAlignments = value;
                // If removeEmptyXmlNodes has already detached this container, assigning here fills
                // a node that is no longer under Alignments. Assign the list before pruning.
                m_xeCurbReturnAlignments.SetAttribute("Count", m_curbReturnAlignments.Count.ToString());
                XmlNode xn = m_xeCurbReturnAlignments.FirstChild;
                while (xn != null)
                {
                    m_xeCurbReturnAlignments.RemoveChild(xn);
                    xn = m_xeCurbReturnAlignments.FirstChild;
                }
                for (int i = 0; i < m_curbReturnAlignments.Count; i++)
                {
                    m_xeCurbReturnAlignments.AppendChild(m_curbReturnAlignments[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of miscellaneous alignment objects for the drawing.
        /// </summary>
        public List<MiscellaneousAlignmentInfo> MiscellaneousAlignments
        {
            get { return m_miscAlignments; }
            set
            {
                m_miscAlignments = value;
                m_xeMiscellaneousAlignments.SetAttribute("Count", m_miscAlignments.Count.ToString());
                XmlNode xn = m_xeMiscellaneousAlignments.FirstChild;
                while (xn != null)
                {
                    m_xeMiscellaneousAlignments.RemoveChild(xn);
                    xn = m_xeMiscellaneousAlignments.FirstChild;
                }
                for (int i = 0; i < m_miscAlignments.Count; i++)
                {
                    m_xeMiscellaneousAlignments.AppendChild(m_miscAlignments[i].xml);
                }
            }
        }
        
        /// <summary>
        /// A list of corridor objects for the drawing.
        /// </summary>
        public List<CorridorInfo> Corridors
        {
            get { return m_corridors; }
            set
            {
                m_corridors = value;
                // Corridors and intersections are separate sections; assigning one list leaves the
                // other's container untouched.
                m_xeCorridors.SetAttribute("Count", m_corridors.Count.ToString());
                XmlNode xn = m_xeCorridors.FirstChild;
                while (xn != null)
                {
                    m_xeCorridors.RemoveChild(xn);
                    xn = m_xeCorridors.FirstChild;
                }
                for (int i = 0; i < m_corridors.Count; i++)
                {
                    m_xeCorridors.AppendChild(m_corridors[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of intersection objects for the drawing.
        /// </summary>
        public List<IntersectionInfo> Intersections
        {
            get { return m_intersections; }
            set
            {
                m_intersections = value;
                m_xeIntersections.SetAttribute("Count", m_intersections.Count.ToString());
                XmlNode xn = m_xeIntersections.FirstChild;
                while (xn != null)
                {
                    m_xeIntersections.RemoveChild(xn);
                    xn = m_xeIntersections.FirstChild;
                }
                for (int i = 0; i < m_intersections.Count; i++)
                {
                    m_xeIntersections.AppendChild(m_intersections[i].xml);
                }
            }
        }
        
        /// <summary>
        /// A list of surface objects for the drawing.
        /// </summary>
        public List<SurfaceInfo> Surfaces
        {
            get { return m_surfaces; }
            set
            {
                m_surfaces = value;
                // Surfaces appear before Alignments in the output because the constructor appended
                // their container earlier, not because of when this setter is called.
                m_xeSurfaces.SetAttribute("Count", m_surfaces.Count.ToString());
                XmlNode xn = m_xeSurfaces.FirstChild;
                while (xn != null)
                {
                    m_xeSurfaces.RemoveChild(xn);
                    xn = m_xeSurfaces.FirstChild;
                }
                for (int i = 0; i < m_surfaces.Count; i++)
                {
                    m_xeSurfaces.AppendChild(m_surfaces[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of pipe network objects for the drawing.
        /// </summary>
        public List<PipeNetworkInfo> PipeNetworks
        {
            get { return m_pipeNetworks; }
            set
            {
                m_pipeNetworks = value;
                m_xePipeNetworks.SetAttribute("Count", m_pipeNetworks.Count.ToString());
                XmlNode xn = m_xePipeNetworks.FirstChild;
                while (xn != null)
                {
                    m_xePipeNetworks.RemoveChild(xn);
                    xn = m_xePipeNetworks.FirstChild;
                }
                for (int i = 0; i < m_pipeNetworks.Count; i++)
                {
                    m_xePipeNetworks.AppendChild(m_pipeNetworks[i].xml);
                }
            }
        }
        
        /// <summary>
        /// A list of assemblies for the drawing.
        /// </summary>
        public List<AssemblyInfo> Assemblies
        {
            get { return m_assemblies; }
            set
            {
                m_assemblies = value;
                // Assemblies and subassemblies live in separate top-level sections, and each is
                // pruned by its own list count.
                m_xeAssemblies.SetAttribute("Count", m_assemblies.Count.ToString());
                XmlNode xn = m_xeAssemblies.FirstChild;
                while (xn != null)
                {
                    m_xeAssemblies.RemoveChild(xn);
                    xn = m_xeAssemblies.FirstChild;
                }
                for (int i = 0; i < m_assemblies.Count; i++)
                {
                    m_xeAssemblies.AppendChild(m_assemblies[i].xml);
                }
            }
        }          
                
        /// <summary>
        /// A list of subassemblies for the drawing.
        /// </summary>
        public List<SubassemblyInfo> Subassemblies
        {
            get { return m_subassemblies; }
            set
            {
                m_subassemblies = value;
                m_xeSubassemblies.SetAttribute("Count", m_subassemblies.Count.ToString());
                XmlNode xn = m_xeSubassemblies.FirstChild;
                while (xn != null)
                {
                    m_xeSubassemblies.RemoveChild(xn);
                    xn = m_xeSubassemblies.FirstChild;
                }
                for (int i = 0; i < m_subassemblies.Count; i++)
                {
                    m_xeSubassemblies.AppendChild(m_subassemblies[i].xml);
                }
            }
        }  

        /// <summary>
        /// A list of survey figures for the drawing.
        /// </summary>
        public List<SurveyFigureInfo> SurveyFigures
        {
            get { return m_surveyFigures; }
            set
            {
                m_surveyFigures = value;
                // Survey figures are written after survey networks in the output, the order the
                // constructor appended them, even though this property is declared first.
                m_xeSurveyFigures.SetAttribute("Count", m_surveyFigures.Count.ToString());
                XmlNode xn = m_xeSurveyFigures.FirstChild;
                while (xn != null)
                {
                    m_xeSurveyFigures.RemoveChild(xn);
                    xn = m_xeSurveyFigures.FirstChild;
                }
                for (int i = 0; i < m_surveyFigures.Count; i++)
                {
                    m_xeSurveyFigures.AppendChild(m_surveyFigures[i].xml);
                }
            }
        }

        /// <summary>
        /// A list of survey networks for the drawing.
        /// </summary>
        public List<SurveyNetworkInfo> SurveyNetworks
        {
            get { return m_surveyNetworks; }
            set
            {
                m_surveyNetworks = value;
                m_xeSurveyNetworks.SetAttribute("Count", m_surveyNetworks.Count.ToString());
                XmlNode xn = m_xeSurveyNetworks.FirstChild;
                while (xn != null)
                {
                    m_xeSurveyNetworks.RemoveChild(xn);
                    xn = m_xeSurveyNetworks.FirstChild;
                }
                for (int i = 0; i < m_surveyNetworks.Count; i++)
                {
                    m_xeSurveyNetworks.AppendChild(m_surveyNetworks[i].xml);
                }
            }
        }

		/// <summary>
		/// A list of view frame groups for the drawing.
		/// </summary>
		public List<ViewFrameGroupInfo> ViewFrameGroups
		{
			get { return m_viewFrameGroups; }
			set
			{
				m_viewFrameGroups = value;
				// View frame groups form the last section appended by the constructor. After
				// pruning they are still followed by any point clouds, custom properties or
				// external references that remain, since those came earlier in the append order.
				m_xeViewFrameGroups.SetAttribute("Count", m_viewFrameGroups.Count.ToString());
				XmlNode xn = m_xeViewFrameGroups.FirstChild;
				while (xn != null)
				{
					m_xeViewFrameGroups.RemoveChild(xn);
					xn = m_xeViewFrameGroups.FirstChild;
				}
				for (int i = 0; i < m_viewFrameGroups.Count; i++)
				{
					m_xeViewFrameGroups.AppendChild(m_viewFrameGroups[i].xml);
				}
			}
		}
	   
		/// <summary>
		/// Reads the unit info for the drawing.
		/// </summary>
		public void getUnitInfo()
        {
            // Takes whichever document is active at call time. This read sits outside the try
            // below, so an exception from it reaches the caller instead of the message box.
            m_cvDoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument;
            try
            {
                // CoordinateZone is assigned before any unit is read, and every read finishes
                // before the first switch. If a read throws, CoordinateZone is the only value this
                // call writes.
                this.CoordinateZone = m_cvDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode;
                // Each setting is cast to int so the switches below can match plain integer codes.
                // The same code names the same unit across settings: for example, every linear
                // switch maps 30 to a foot-based name.
                int du = (int)m_cvDoc.Settings.DrawingSettings.UnitZoneSettings.DrawingUnits;                
                int au = (int)m_cvDoc.Settings.DrawingSettings.UnitZoneSettings.AngularUnits;                
                int i2m = (int)m_cvDoc.Settings.DrawingSettings.UnitZoneSettings.ImperialToMetricConversion;                
                int angleUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Angle.Unit.Value;
                int distanceUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Distance.Unit.Value;
                int areaUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Area.Unit.Value;
                int coordinateUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Coordinate.Unit.Value;
                int timeUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Time.Unit.Value;
                int dimensionUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Dimension.Unit.Value;
                int elevationUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Elevation.Unit.Value;
                int volumeUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Volume.Unit.Value;
                int speedUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Speed.Unit.Value;
                int latLongUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.LatLong.Unit.Value;
                int stationUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Station.Unit.Value;
                int accelerationUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Acceleration.Unit.Value;
                int pressureUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Pressure.Unit.Value;
                int directionUnitValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Direction.Unit.Value;
                int directionMeasurementValue = (int)m_cvDoc.Settings.DrawingSettings.AmbientSettings.Direction.MeasurementType.Value;
                // None of the switches has a default. An unrecognized code writes nothing, so that
                // unit's attribute stays absent, or keeps a value from an earlier call, and its
                // getter returns String.Empty when absent.
                switch (directionMeasurementValue)
                {
                    case 2785:
                        this.DirectionMeasurementType = "Bearings";
                        break;
                    case 2786:
                        this.DirectionMeasurementType = "North Azimuth";
                        break;
                    case 2787:
                        this.DirectionMeasurementType = "Sourth Azimuth";
                        break;
                }
                switch (directionUnitValue)
                {
                    // Direction, latitude/longitude and angle units use the same three codes, 178
                    // for radian, 179 for degree and 180 for grad, with lowercase singular names.
                    case 179:
                        this.DirectionUnit = "degree";
                        break;
                    case 180:
                        this.DirectionUnit = "grad";
                        break;
                    case 178:
                        this.DirectionUnit = "radian";
                        break;
                }
                switch (pressureUnitValue)
                {
                    // Five pressure codes are recognized. Any other code leaves PressureUnit
                    // unset.
                    case 240:
                        this.PressureUnit = "kilopascal";
                        break;
                    case 241:
                        this.PressureUnit = "megapascal";
                        break;
                    case 13:
                        this.PressureUnit = "pascals";
                        break;
                    case 242:
                        this.PressureUnit = "psi";
                        break;
                    case 261:
                        this.PressureUnit = "bar";
                        break;
                }
                switch (accelerationUnitValue)
                {
                    case 203:
                        this.AccelerationUnit = "foot/sec.^2";
                        break;
                    case 202:
                        this.AccelerationUnit = "meter/sec.^2";
                        break;
                }
                switch (stationUnitValue)
                {
                    // The station switch is the first of five identical linear mappings, for
                    // station, elevation, dimension, coordinate and distance. For example 2 gives
                    // "meter", 30 gives "foot" and 44 gives "mile".
                    case 24:
                        this.StationUnit = "centimeter";
                        break;
                    case 23:
                        this.StationUnit = "decimeter";
                        break;
                    case 30:
                        this.StationUnit = "foot";
                        break;
                    case 31:
                        this.StationUnit = "inch";
                        break;
                    case 20:
                        this.StationUnit = "kilometer";
                        break;
                    case 2:
                        this.StationUnit = "meter";
                        break;
                    case 44:
                        this.StationUnit = "mile";
                        break;
                    case 25:
                        this.StationUnit = "millimeter";
                        break;
                    case 33:
                        this.StationUnit = "yard";
                        break;
                }
                switch (latLongUnitValue)
                {
                    case 179:
                        this.LatLongUnit = "degree";
                        break;
                    case 180:
                        this.LatLongUnit = "grad";
                        break;
                    case 178:
                        this.LatLongUnit = "radian";
                        break;
                }
                switch (volumeUnitValue)
                {
                    // Only three volume codes are mapped, one each for cubic foot, cubic meter and
                    // cubic yard.
                    case 130:
                        this.VolumeUnit = "cubic foot";
                        break;
                    case 96:
                        this.VolumeUnit = "cubic meter";
                        break;
                    case 153:
                        this.VolumeUnit = "cubic yard";
                        break;
                }
                switch (elevationUnitValue)
                {
                    case 24:
                        this.ElevationUnit = "centimeter";
                        break;
                    case 23:
                        this.ElevationUnit = "decimeter";
                        break;
                    case 30:
                        this.ElevationUnit = "foot";
                        break;
                    case 31:
                        this.ElevationUnit = "inch";
                        break;
                    case 20:
                        this.ElevationUnit = "kilometer";
                        break;
                    case 2:
                        this.ElevationUnit = "meter";
                        break;
                    case 44:
                        this.ElevationUnit = "mile";
                        break;
                    case 25:
                        this.ElevationUnit = "millimeter";
                        break;
                    case 33:
                        this.ElevationUnit = "yard";
                        break;
                }
                switch (dimensionUnitValue)
                {
                    case 24:
                        this.DimensionUnit = "centimeter";
                        break;
                    case 23:
                        this.DimensionUnit = "decimeter";
                        break;
                    case 30:
                        this.DimensionUnit = "foot";
                        break;
                    case 31:
                        this.DimensionUnit = "inch";
                        break;
                    case 20:
                        this.DimensionUnit = "kilometer";
                        break;
                    case 2:
                        this.DimensionUnit = "meter";
                        break;
                    case 44:
                        this.DimensionUnit = "mile";
                        break;
                    case 25:
                        this.DimensionUnit = "millimeter";
                        break;
                    case 33:
                        this.DimensionUnit = "yard";
                        break;
                }
                switch (timeUnitValue)
                {
                    // Time codes run from 300 to 304, but not in size order: 304 is year while 303
                    // is day.
                    case 303:
                        this.TimeUnit = "day";
                        break;
                    case 302:
                        this.TimeUnit = "hour";
                        break;
                    case 301:
                        this.TimeUnit = "minute";
                        break;
                    case 300:
                        this.TimeUnit = "second";
                        break;
                    case 304:
                        this.TimeUnit = "year";
                        break;
                }
                switch (coordinateUnitValue)
                {
                    case 24:
                        this.CoordinateUnit = "centimeter";
                        break;
                    case 23:
                        this.CoordinateUnit = "decimeter";
                        break;
                    case 30:
                        this.CoordinateUnit = "foot";
                        break;
                    case 31:
                        this.CoordinateUnit = "inch";
                        break;
                    case 20:
                        this.CoordinateUnit = "kilometer";
                        break;
                    case 2:
                        this.CoordinateUnit = "meter";
                        break;
                    case 44:
                        this.CoordinateUnit = "mile";
                        break;
                    case 25:
                        this.CoordinateUnit = "millimeter";
                        break;
                    case 33:
                        this.CoordinateUnit = "yard";
                        break;
                }
                switch (areaUnitValue)
                {
                    // Area names come from seven codes. For example a code of 61 sets AreaUnit to
                    // "hectare" and 55 sets "square meter".
                    case 57:
                        this.AreaUnit = "acre";
                        break;
                    case 61:
                        this.AreaUnit = "hectare";
                        break;
                    case 56:
                        this.AreaUnit = "square foot";
                        break;
                    case 75:
                        this.AreaUnit = "square kilometer";
                        break;
                    case 55:
                        this.AreaUnit = "square meter";
                        break;
                    case 83:
                        this.AreaUnit = "square mile";
                        break;
                    case 93:
                        this.AreaUnit = "square yard";
                        break;
                }
                switch (distanceUnitValue)
                {
                    case 24:
                        this.DistanceUnit = "centimeter";
                        break;
                    case 23:
                        this.DistanceUnit = "decimeter";
                        break;
                    case 30:
                        this.DistanceUnit = "foot";
                        break;
                    case 31:
                        this.DistanceUnit = "inch";
                        break;
                    case 20:
                        this.DistanceUnit = "kilometer";
                        break;
                    case 2:
                        this.DistanceUnit = "meter";
                        break;
                    case 44:
                        this.DistanceUnit = "mile";
                        break;
                    case 25:
                        this.DistanceUnit = "millimeter";
                        break;
                    case 33:
                        this.DistanceUnit = "yard";
                        break;
                }
                switch (angleUnitValue)
                {
                    case 179:
                        this.AngleUnit = "degree";
                        break;
                    case 180:
                        this.AngleUnit = "grad";
                        break;
                    case 178:
                        this.AngleUnit = "radian";
                        break;
                }
                // Only two conversion codes are recognized, and each produces a descriptive label
                // rather than a single unit word.
                switch (i2m)
                {
                    case 536870912:
                        this.ImperialToMetricConversion = "Int'l Foot (1' = 0.3048m)";
                        break;
                    case 1073741824:
                        this.ImperialToMetricConversion = "US Survey Foot (39.37\" = 1m)";
                        break;
                }
                switch (du)
                {
                    
                    // DrawingUnits uses capitalized names: code 30 gives "Feet" here, while
                    // DistanceUnit gets "foot" for the same code.
                    case 2:
                        this.DrawingUnits = "Meter";
                        break;
                    case 30:
                        this.DrawingUnits = "Feet";
                        break;
                }
                switch (au)
                {
                    // Angular units reuse the 178 to 180 codes but with capitalized plural names
                    // such as "Degrees". AngularUnits and AngleUnit can therefore show the same
                    // code in two spellings.
                    case 179:                        
                        this.AngularUnits = "Degrees";
                        break;
                    case 180:
                        this.AngularUnits = "Grads";
                        break;
                    case 178:
                        this.AngularUnits = "Radians";
                        break;
                }
            }
            catch (Exception ex)
            {
                // Any failure in the reads or assignments is shown to the user as the full
                // exception text and then swallowed. The caller cannot tell from this method
                // whether the units were read.
                MessageBox.Show(ex.ToString());
            }
        }
    }
}
