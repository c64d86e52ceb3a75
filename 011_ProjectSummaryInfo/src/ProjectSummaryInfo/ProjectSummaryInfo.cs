/*
 * Builds an XML description of alignments, assemblies, baselines, corridors and catchments by
 * pairing each Info object with an XmlElement created from a shared XmlDocument. BaseInfo keeps
 * each value twice, in a field and as an attribute on its element, so a property setter updates
 * the XML at once. The container classes hold lists of child Info objects; when a list is assigned
 * they rebuild a wrapper element with a Count attribute and append each child's element to it.
 * Children must therefore be built from the same document, with their elements ready, before the
 * parent's list is set.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace ProjectSummaryInfo
{
    /// <summary>
    /// Shared base for every Info type here: a derived constructor must assign xml before it calls
    /// any setter, because each setter writes to m_xe and a null element makes the call throw.
    /// </summary>
    public class BaseInfo
    {
        /// <summary>
        /// Backing fields start as empty strings, so getters return "" rather than null for a value
        /// never set; m_bIsReference starts false.
        /// </summary>
        private string m_sName = "";
        private string m_sDescription = "";
        private string m_sDrawing = "";
        private string m_sStyle = "";
        private string m_sLayer = "";
        private bool m_bIsReference;
        /// <summary>
        /// m_xe is the element this object writes its attributes to; m_xmlDoc is the document used
        /// to create wrapper elements, and any element appended under m_xe must come from it.
        /// </summary>
        private XmlElement m_xe;
        private XmlDocument m_xmlDoc;

        /// <summary>
        /// Leaves xml unset, so every property setter throws until xml is assigned.
        /// </summary>
        public BaseInfo() { }

        /// <summary>
        /// Fills fields only: no element exists yet, so none of these values reaches an attribute
        /// unless the matching setter runs after xml is assigned.
        /// </summary>
        public BaseInfo(string sName, string sDescription, string sStyle, string sDrawing, bool bIsReference)
        {
            m_sName = sName;
            m_sDescription = sDescription;
            m_sStyle = sStyle;
            m_sDrawing = sDrawing;
            m_bIsReference = bIsReference;
        }

        public BaseInfo(string sName, string sDescription, string sStyle, string sLayer, string sDrawing, bool bIsReference)
        {
            m_sName = sName;
            m_sDescription = sDescription;
            m_sStyle = sStyle;
            m_sLayer = sLayer;
            m_sDrawing = sDrawing;
            m_bIsReference = bIsReference;
        }

        /// <summary>
        /// Unlike the six-argument form, this leaves m_bIsReference at false.
        /// </summary>
        public BaseInfo(string sName, string sDescription, string sStyle, string sLayer, string sDrawing)
        {
            m_sName = sName;
            m_sDescription = sDescription;
            m_sStyle = sStyle;
            m_sDrawing = sDrawing;
            m_sLayer = sLayer;
        }

        public BaseInfo(string sName, string sDescription, string sStyle, string sDrawing)
        {
            m_sName = sName;
            m_sDescription = sDescription;
            m_sStyle = sStyle;
            m_sDrawing = sDrawing;
        }

        /// <summary>
        /// Empties xe by removing its first child until none remain; attributes are not child
        /// nodes, so a Count set before the call survives it. The ref parameter is only read, never
        /// reassigned.
        /// </summary>
        public void clearXmlElements(ref XmlElement xe)
        {
            XmlNode oldChild = xe.FirstChild;
            while (oldChild != null)
            {
                xe.RemoveChild(oldChild);
                oldChild = xe.FirstChild;
            }
        }

        /// <summary>
        /// Each setter below follows this pattern: update the field, then overwrite the attribute
        /// of the same meaning, so the element always shows the last value set.
        /// </summary>
        public string Name
        {
            get { return m_sName; }
            set
            {
                m_sName = value;
                m_xe.SetAttribute("Name", m_sName);
            }
        }

        public string Description
        {
            get { return m_sDescription; }
            set
            {
                m_sDescription = value;
                m_xe.SetAttribute("Description", m_sDescription);
            }
        }

        public string Style
        {
            get { return m_sStyle; }
            set
            {
                m_sStyle = value;
                m_xe.SetAttribute("Style", m_sStyle);
            }
        }

        public string Drawing
        {
            get { return m_sDrawing; }
            set
            {
                m_sDrawing = value;
                m_xe.SetAttribute("Drawing", m_sDrawing);
            }
        }

        public bool IsReference
        {
            get { return m_bIsReference; }
            set
            {
                m_bIsReference = value;
                // XmlConvert.ToString writes the flag as "true" or "false", under the attribute
                // name IsReferenceObject.
                m_xe.SetAttribute("IsReferenceObject", XmlConvert.ToString(m_bIsReference));
            }
        }

        public string Layer
        {
            get { return m_sLayer; }
            set
            {
                m_sLayer = value;
                m_xe.SetAttribute("Layer", m_sLayer);
            }
        }

        /// <summary>
        /// Assigning xml swaps the target element; attributes already written to the old element
        /// are not carried over.
        /// </summary>
        public XmlElement xml
        {
            get { return m_xe; }
            set { m_xe = value; }
        }

        public XmlDocument XmlDoc
        {
            get { return m_xmlDoc; }
            set { m_xmlDoc = value; }
        }
    }

    // alignments:
    public class AlignmentInfo : BaseInfo
    {
        string m_sType = "";
        XmlElement m_xeProfiles;
        XmlElement m_xeProfileViews;
        XmlElement m_xeSampleLineGroups;
        List<ProfileInfo> m_profiles = new List<ProfileInfo>();
        List<ProfileViewInfo> m_profileviews = new List<ProfileViewInfo>();
        List<SampleLineGroupInfo> m_samplelinegroups = new List<SampleLineGroupInfo>();

        /// <summary>
        /// XmlDoc and xml are set first so the setters that follow have an element to write to;
        /// attributes appear in call order: Name, Description, Style, Drawing, IsReferenceObject.
        /// </summary>
        public AlignmentInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, List<ProfileInfo> profInfos, List<ProfileViewInfo> pvInfos, List<SampleLineGroupInfo> slgInfos, string sDrawing)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Alignment");
            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;
            this.Drawing = sDrawing;
            this.IsReference = bIsReference;

            // A wrapper is created only for a non-empty list, so an alignment with no profiles
            // gets no Profiles element and keeps its own empty list rather than profInfos.
            // Wrappers are appended in the fixed order Profiles, ProfileViews, SampleLineGroups; a
            // null list throws on Count.
            if (profInfos.Count > 0)
            {
                this.m_xeProfiles = xmlDoc.CreateElement("Profiles");
                xml.AppendChild(this.m_xeProfiles);
                Profiles = profInfos;
            }
            if (pvInfos.Count > 0)
            {
                this.m_xeProfileViews = xmlDoc.CreateElement("ProfileViews");
                xml.AppendChild(this.m_xeProfileViews);
                ProfileViews = pvInfos;
            }

            if (slgInfos.Count > 0)
            {
                this.m_xeSampleLineGroups = xmlDoc.CreateElement("SampleLineGroups");
                xml.AppendChild(this.m_xeSampleLineGroups);
                SampleLineGroups = slgInfos;
            }
        }

        /// <summary>
        /// No constructor sets Type, so the Type attribute is present only after this setter runs.
        /// </summary>
        public string Type
        {
            get { return m_sType; }
            set
            {
                m_sType = value;
                xml.SetAttribute("Type", m_sType);
            }
        }

        /// <summary>
        /// The setter keeps the caller's list itself, so later edits to that list change Profiles
        /// but not the XML until the setter runs again. An empty list returns early, leaving any
        /// earlier wrapper, its Count and its children in place.
        /// </summary>
        public List<ProfileInfo> Profiles
        {
            get { return this.m_profiles; }
            set
            {
                this.m_profiles = value;

                if (this.m_profiles.Count == 0)
                    return;

                // When the list is assigned after construction, the wrapper is made here and
                // appended after whatever children xml already has.
                if (this.m_xeProfiles == null)
                {
                    this.m_xeProfiles = this.XmlDoc.CreateElement("Profiles");
                    this.xml.AppendChild(this.m_xeProfiles);
                }

                XmlElement xe = this.m_xeProfiles;

                List<ProfileInfo> profInfos = this.m_profiles;
                // Example: three profiles give Count="3"; the old children are then removed and
                // the three profile elements appended in list order.
                xe.SetAttribute("Count", profInfos.Count.ToString());

                this.clearXmlElements(ref xe);

                foreach (ProfileInfo pv in profInfos)
                {
                    // Each pv.xml must come from the same XmlDocument or AppendChild throws; an
                    // element that already has a parent is moved here from it.
                    xe.AppendChild(pv.xml);
                }
            }
        }

        /// <summary>
        /// Same rebuild as Profiles for the ProfileViews wrapper: store the list, stop on empty,
        /// create the wrapper if missing, set Count, clear, append each element.
        /// </summary>
        public List<ProfileViewInfo> ProfileViews
        {
            get { return this.m_profileviews; }
            set
            {
                this.m_profileviews = value;

                if (this.m_profileviews.Count == 0)
                    return;

                if (this.m_xeProfileViews == null)
                {
                    this.m_xeProfileViews = this.XmlDoc.CreateElement("ProfileViews");
                    this.xml.AppendChild(this.m_xeProfileViews);
                }

                XmlElement xe = this.m_xeProfileViews;

                List<ProfileViewInfo> profViewInfos = this.m_profileviews;
                xe.SetAttribute("Count", profViewInfos.Count.ToString());

                this.clearXmlElements(ref xe);

                foreach (ProfileViewInfo pv in profViewInfos)
                {
                    xe.AppendChild(pv.xml);
                }
            }
        }

        /// <summary>
        /// Same steps for the SampleLineGroups wrapper; each group's xml must already exist and
        /// come from XmlDoc.
        /// </summary>
        public List<SampleLineGroupInfo> SampleLineGroups
        {
            get { return this.m_samplelinegroups; }
            set
            {
                this.m_samplelinegroups = value;

                if (this.m_samplelinegroups.Count == 0)
                    return;

                if (this.m_xeSampleLineGroups == null)
                {
                    this.m_xeSampleLineGroups = this.XmlDoc.CreateElement("SampleLineGroups");
                    this.xml.AppendChild(this.m_xeSampleLineGroups);
                }

                XmlElement xe = this.m_xeSampleLineGroups;

                List<SampleLineGroupInfo> slgInfos = this.m_samplelinegroups;
                xe.SetAttribute("Count", slgInfos.Count.ToString());

                this.clearXmlElements(ref xe);

                foreach (SampleLineGroupInfo sp in slgInfos)
                {
                    xe.AppendChild(sp.xml);
                }
            }
        }
    }
    // Centerline Alignment (which inherits AlignmentInfo):
    public class CenterlineAlignmentInfo : AlignmentInfo
    {
        /// <summary>
        /// Passes every argument to AlignmentInfo unchanged, so its element is still named
        /// Alignment and nothing in the XML marks it as a centerline.
        /// </summary>
        public CenterlineAlignmentInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, List<ProfileInfo> profInfos, List<ProfileViewInfo> pvInfos, List<SampleLineGroupInfo> slgInfos, string sDrawing)
            : base(ref xmlDoc, sName, sDescription, sStyle, bIsReference, profInfos, pvInfos, slgInfos, sDrawing) { }
    }

    // Curb Return Alignment (which inherits AlignmentInfo):
    public class CurbReturnAlignmentInfo : AlignmentInfo
    {
        /// <summary>
        /// Same pass-through as the centerline form; the element name stays Alignment.
        /// </summary>
        public CurbReturnAlignmentInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, bool bIsReference, List<ProfileInfo> profInfos, List<ProfileViewInfo> pvInfos, List<SampleLineGroupInfo> slgInfos, string sDrawing)
            : base(ref xmlDoc, sName, sDescription, sStyle, bIsReference, profInfos, pvInfos, slgInfos, sDrawing) { }
    }
    // assemblies:
    public class AssemblyInfo : BaseInfo
    {
        string m_sCodeSetStyleName = "";
        string m_sDisplayName = "";
        List<SubassemblyInfo> m_subassemblies = new List<SubassemblyInfo>();

        XmlElement m_xeSubassemblies;

        /// <summary>
        /// Creates a bare Assembly element with no attributes; fields keep their empty defaults
        /// until their setters are called.
        /// </summary>
        public AssemblyInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Assembly");
        }

        /// <summary>
        /// Attributes are written in call order: Name, Description, CodeSetStyleName, DisplayName,
        /// Style, Drawing; no IsReferenceObject or Layer attribute is added.
        /// </summary>
        public AssemblyInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sCodeSetStyleName, string sDisplayName, string sStyle, string sDrawing)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Assembly");
            this.Name = sName;
            this.Description = sDescription;
            this.CodeSetStyleName = sCodeSetStyleName;
            this.DisplayName = sDisplayName;
            this.Style = sStyle;
            this.Drawing = sDrawing;
        }

        public AssemblyInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sCodeSetStyleName, string sDisplayName, string sStyle, string sDrawing, List<SubassemblyInfo> subassemblies)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Assembly");
            this.Name = sName;
            this.Description = sDescription;
            this.CodeSetStyleName = sCodeSetStyleName;
            this.DisplayName = sDisplayName;
            this.Style = sStyle;
            this.Drawing = sDrawing;

            // As with alignments, the Subassemblies wrapper exists only when the list has entries.
            if (subassemblies.Count > 0)
            {
                this.m_xeSubassemblies = xmlDoc.CreateElement("Subassemblies");
                xml.AppendChild(this.m_xeSubassemblies);
                Subassemblies = subassemblies;
            }
        }

        public string CodeSetStyleName
        {
            get { return m_sCodeSetStyleName; }
            set
            {
                m_sCodeSetStyleName = value;
                xml.SetAttribute("CodeSetStyleName", m_sCodeSetStyleName);
            }
        }

        public string DisplayName
        {
            get { return m_sDisplayName; }
            set
            {
                m_sDisplayName = value;
                xml.SetAttribute("DisplayName", m_sDisplayName);
            }
        }

        /// <summary>
        /// Same rebuild as AlignmentInfo.Profiles: for example, two subassemblies give Count="2"
        /// and two appended elements.
        /// </summary>
        public List<SubassemblyInfo> Subassemblies
        {
            get { return this.m_subassemblies; }
            set
            {
                this.m_subassemblies = value;

                if (this.m_subassemblies.Count == 0)
                    return;

                if (this.m_xeSubassemblies == null)
                {
                    this.m_xeSubassemblies = this.XmlDoc.CreateElement("Subassemblies");
                    this.xml.AppendChild(this.m_xeSubassemblies);
                }

                XmlElement xe = this.m_xeSubassemblies;

                List<SubassemblyInfo> subInfos = this.m_subassemblies;
                xe.SetAttribute("Count", subInfos.Count.ToString());

                this.clearXmlElements(ref xe);

                foreach (SubassemblyInfo si in subInfos)
                {
                    xe.AppendChild(si.xml);
                }
            }
        }
    }

    // baselines:
    public class BaselineInfo : BaseInfo
    {
        string m_sAlignment = "";
        string m_sProfile = "";
        List<BaselineRegionInfo> m_regions = new List<BaselineRegionInfo>();

        XmlElement m_xeBaselineRegions;

        /// <summary>
        /// Leaves XmlDoc and xml unset, so AlignmentName and ProfileName throw, and so does Regions
        /// when given a non-empty list, until both are assigned.
        /// </summary>
        public BaselineInfo() { }

        public BaselineInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Baseline");
        }

        /// <summary>
        /// The wrapper is named Regions; AlignmentName and ProfileName are not set here, so the
        /// Alignment and Profile attributes appear only once their setters run.
        /// </summary>
        public BaselineInfo(ref XmlDocument xmlDoc, List<BaselineRegionInfo> regions)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Baseline");

            if (regions.Count > 0)
            {
                this.m_xeBaselineRegions = xmlDoc.CreateElement("Regions");
                xml.AppendChild(this.m_xeBaselineRegions);
                Regions = regions;
            }
        }

        public string AlignmentName
        {
            get { return m_sAlignment; }
            set
            {
                m_sAlignment = value;
                xml.SetAttribute("Alignment", m_sAlignment);
            }
        }

        public string ProfileName
        {
            get { return m_sProfile; }
            set
            {
                m_sProfile = value;
                xml.SetAttribute("Profile", m_sProfile);
            }
        }

        /// <summary>
        /// Same rebuild as Profiles, using the Regions wrapper.
        /// </summary>
        public List<BaselineRegionInfo> Regions
        {
            get { return this.m_regions; }
            set
            {
                this.m_regions = value;

                if (this.m_regions.Count == 0)
                    return;

                if (this.m_xeBaselineRegions == null)
                {
                    this.m_xeBaselineRegions = this.XmlDoc.CreateElement("Regions");
                    this.xml.AppendChild(this.m_xeBaselineRegions);
                }

                XmlElement xe = this.m_xeBaselineRegions;

                List<BaselineRegionInfo> regionInfos = this.m_regions;
                xe.SetAttribute("Count", regionInfos.Count.ToString());

                this.clearXmlElements(ref xe);

                foreach (BaselineRegionInfo bri in regionInfos)
                {
                    xe.AppendChild(bri.xml);
                }
            }
        }
    }

    /// <summary>
    /// One span of a baseline: an assembly name plus start and end stations, all kept as the given
    /// text and written to attributes unparsed.
    /// </summary>
    public class BaselineRegionInfo : BaseInfo
    {
        string m_sAssembly = "";
        string m_sStartStation = "";
        string m_sEndStation = "";

        public BaselineRegionInfo() { }

        public BaselineRegionInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Region");
        }

        /// <summary>
        /// Attribute order follows the calls: Name, Assembly, StartStation, EndStation.
        /// </summary>
        public BaselineRegionInfo(ref XmlDocument xmlDoc, string sName, string sAssembly, string sStartStation, string sEndStation)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Region");
            this.Name = sName;
            this.Assembly = sAssembly;
            this.StartStation = sStartStation;
            this.EndStation = sEndStation;
        }

        public string StartStation
        {
            get { return m_sStartStation; }
            set
            {
                m_sStartStation = value;
                xml.SetAttribute("StartStation", m_sStartStation);
            }
        }

        public string Assembly
        {
            get { return m_sAssembly; }
            set
            {
                m_sAssembly = value;
                xml.SetAttribute("Assembly", m_sAssembly);
            }
        }

        public string EndStation
        {
            get { return m_sEndStation; }
            set
            {
                m_sEndStation = value;
                xml.SetAttribute("EndStation", m_sEndStation);
            }
        }
    }


    // corridors:
    public class CorridorInfo : BaseInfo
    {
        List<BaselineInfo> m_baselines = new List<BaselineInfo>();
        XmlElement m_xeBaselines;

        /// <summary>
        /// Creates a Corridor element with Name, Description, Style and Drawing; if Baselines is
        /// assigned later, its setter creates the wrapper.
        /// </summary>
        public CorridorInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Corridor");
            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;
            this.Drawing = sDrawing;
        }

        public CorridorInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sDrawing, List<BaselineInfo> baselines)
        {
            this.XmlDoc = xmlDoc;
            this.xml = xmlDoc.CreateElement("Corridor");
            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;
            this.Drawing = sDrawing;

            // A Baselines wrapper is made only for a non-empty list, as with the other containers.
            if (baselines.Count > 0)
            {
                this.m_xeBaselines = xmlDoc.CreateElement("Baselines");
                xml.AppendChild(this.m_xeBaselines);
                Baselines = baselines;
            }
        }

        public List<BaselineInfo> Baselines
        {
            get { return this.m_baselines; }
            set
            {
                this.m_baselines = value;

                if (this.m_baselines.Count == 0)
                    return;

                if (this.m_xeBaselines == null)
                {
                    this.m_xeBaselines = this.XmlDoc.CreateElement("Baselines");
                    this.xml.AppendChild(this.m_xeBaselines);
                }

                // Example: two baselines give Count="2"; each baseline's element is appended
                // whole, including its own Regions wrapper.
                XmlElement xe = this.m_xeBaselines;
                List<BaselineInfo> baselineInfos = this.m_baselines;
                xe.SetAttribute("Count", baselineInfos.Count.ToString());
                this.clearXmlElements(ref xe);

                foreach (BaselineInfo bl in baselineInfos)
                {
                    xe.AppendChild(bl.xml);
                }
            }
        }
    }

    // catchments
    public class CatchmentInfo : BaseInfo
    {
        /// <summary>
        /// Only the element is created from xmlDoc; XmlDoc is left unset, and with no child lists
        /// nothing in this class reads it.
        /// </summary>
        public CatchmentInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, string sLayer, string sDrawing)
        {
            this.xml = xmlDoc.CreateElement("Catchment");
            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;
            // Catchment is the only type here that writes a Layer attribute.
            this.Layer = sLayer;
            this.Drawing = sDrawing;
        }
    }
}
