/*
 * Builds an XML description of shortcut references (project, alignments, profiles, surfaces, pipe
 * networks, view frame groups), sites and structures inside one shared XmlDocument. Each
 * constructor that takes the document creates its object's element from it and keeps it in the
 * inherited xml field, and parents adopt children by appending each child's xml into a container
 * element. Collection setters store the list, write a Count attribute on the container and fill it
 * with the items' elements in list order. ShortcutProjectInfo creates all its containers at
 * construction and SiteInfo its alignment containers, so once the collections are assigned
 * removeEmptyXmlNodes should run to drop containers left empty and write the total alignment
 * Count.
 */
using System.Collections.Generic;
using System.Xml;

namespace ProjectSummaryInfo
{
    /// <summary>
    /// Alignment shortcut whose element can hold a Profiles container of profile shortcut elements;
    /// the subclasses below add no members and only fix the element they create.
    /// </summary>
    public class ShortcutAlignmentInfo : ShortcutInfo
    {
        /// <summary>
        /// Created by the Profiles setter on the first non-empty assignment and reused afterwards,
        /// so at most one Profiles element is appended to xml.
        /// </summary>
        private XmlElement m_xeProfiles;
        List<ShortcutProfileInfo> m_profiles = new List<ShortcutProfileInfo>();

        public ShortcutAlignmentInfo() 
        { }

        /// <summary>
        /// The Alignment element belongs to xmlDoc but is not attached anywhere; it shows up in the
        /// document only once a container appends it.
        /// </summary>
        public ShortcutAlignmentInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Alignment");
        }

        public List<ShortcutProfileInfo> Profiles
        {
            get { return m_profiles; }
            set
            {
                m_profiles = value;
                // An empty list is stored, but the XML is left as it was: no Profiles element is
                // created, and an existing one keeps its earlier Count and children.
                if (m_profiles.Count == 0) return;
                if(m_xeProfiles == null)
                {
                    m_xeProfiles = XmlDoc.CreateElement("Profiles");
                    // Profiles is appended after whatever children the Alignment element already
                    // has.
                    xml.AppendChild(m_xeProfiles);
                }
                XmlElement xeCollection = m_xeProfiles;
                List<ShortcutProfileInfo> myCollection = m_profiles;
                // Count reflects the list just assigned, e.g. two profiles give Count="2".
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                 clearXmlElements(ref xeCollection);
                foreach (ShortcutProfileInfo info in myCollection)
                {
                    // AppendChild moves a node that already has a parent, and throws if info.xml
                    // was created by a different XmlDocument, so each profile must be built from
                    // the same XmlDoc.
                    xeCollection.AppendChild(info.xml);
                }
            }
        }
    }
    /// <summary>
    /// This class defines a shortcut in the object enabler for the
    /// project to reference a given centerline alignment.
    /// </summary>
    public class ShortcutCenterlineAlignmentInfo : ShortcutAlignmentInfo
    {
        /// <summary>
        /// The element is still named Alignment; only the container it is appended into
        /// (CenterlineAlignments here) records the alignment kind.
        /// </summary>
        public ShortcutCenterlineAlignmentInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Alignment");
        }
    }
    /// <summary>
    /// Same as the centerline variant; its element goes under CurbReturnAlignments when assigned
    /// through ShortcutProjectInfo.CurbReturnAlignments.
    /// </summary>
    public class ShortcutCurbReturnAlignmentInfo : ShortcutAlignmentInfo
    {
        public ShortcutCurbReturnAlignmentInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Alignment");
        }
    }
    /// <summary>
    /// Miscellaneous alignments go under MiscellaneousAlignments through the project's setter.
    /// </summary>
    public class ShortcutMiscellaneousAlignmentInfo : ShortcutAlignmentInfo
    {
        public ShortcutMiscellaneousAlignmentInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Alignment");
        }
    }
    /// <summary>
    /// Offset alignments are listed under OffsetAlignments by the project's OffsetAlignments
    /// setter.
    /// </summary>
    public class ShortcutOffsetAlignmentInfo : ShortcutAlignmentInfo
    {
        public ShortcutOffsetAlignmentInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Alignment");
        }
    }
    /// <summary>
    /// Pipe network element, placed under the project's PipeNetworks container by the PipeNetworks
    /// setter.
    /// </summary>
    public class ShortcutPipeNetworkInfo : ShortcutInfo
    {
        public ShortcutPipeNetworkInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("PipeNetwork");
        }

    }
    /// <summary>
    /// Profile element; ShortcutAlignmentInfo.Profiles appends it under that alignment's Profiles
    /// container rather than under the project.
    /// </summary>
    public class ShortcutProfileInfo : ShortcutInfo
    {
        public ShortcutProfileInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Profile");
        }
    }

    /// <summary>
    /// Root ShortcutProject element. The constructor builds every container eagerly, so the null
    /// checks in the setters find them already present and only the list swap and child rebuild
    /// take effect; containers never filled are pruned by removeEmptyXmlNodes.
    /// </summary>
    public class ShortcutProjectInfo : ShortcutInfo
    {
        /// <summary>
        /// Holds the last value read or set; the getter recomputes it from the four alignment lists
        /// on every read.
        /// </summary>
        private int m_iAlignmentCount = 0;
        /// <summary>
        /// Same element as the inherited xml; the constructor assigns both at once.
        /// </summary>
        private XmlElement m_xe;
        private XmlElement m_xeAlignments;
        private XmlElement m_xeCenterlineAlignments;
        private XmlElement m_xeOffsetAlignments;
        private XmlElement m_xeCurbReturnAlignments;
        private XmlElement m_xeMiscellaneousAlignments;
        private XmlElement m_xeSurfaces;
        private XmlElement m_xePipeNetworks;
        private XmlElement m_xeViewFrameGroups;
        /// <summary>
        /// Lists start empty, so if a setter is never called removeEmptyXmlNodes treats that kind
        /// as empty and removes its container.
        /// </summary>
        private List<ShortcutCenterlineAlignmentInfo> m_clAlignments = new List<ShortcutCenterlineAlignmentInfo>();
        private List<ShortcutOffsetAlignmentInfo> m_offsetAlignments = new List<ShortcutOffsetAlignmentInfo>();
        private List<ShortcutCurbReturnAlignmentInfo> m_curbReturnAlignments = new List<ShortcutCurbReturnAlignmentInfo>();
        private List<ShortcutMiscellaneousAlignmentInfo> m_miscAlignments = new List<ShortcutMiscellaneousAlignmentInfo>();
        private List<ShortcutSurfaceInfo> m_surfaces = new List<ShortcutSurfaceInfo>();
        private List<ShortcutPipeNetworkInfo> m_pipeNetworks = new List<ShortcutPipeNetworkInfo>();
        private List<ShortcutViewFrameGroupInfo> m_viewFrameGroups = new List<ShortcutViewFrameGroupInfo>();

        public ShortcutProjectInfo(ref XmlDocument xmlDoc)
        {
            // XmlDoc is stored for the setters, which create a missing container from it.
            XmlDoc = xmlDoc;

            // create the root
            m_xe = xml = xmlDoc.CreateElement("ShortcutProject");

            // create the top level container
            m_xeSurfaces = xmlDoc.CreateElement("Surfaces");
            // Append order fixes document order: Surfaces, then Alignments, PipeNetworks and
            // ViewFrameGroups, regardless of the order the setters are later called.
            m_xe.AppendChild(m_xeSurfaces);

            // create the top level container
            m_xeAlignments = xmlDoc.CreateElement("Alignments");
            m_xe.AppendChild(m_xeAlignments);

            // create the containers
            m_xeCenterlineAlignments = xmlDoc.CreateElement("CenterlineAlignments");
            m_xeOffsetAlignments = xmlDoc.CreateElement("OffsetAlignments");
            m_xeCurbReturnAlignments = xmlDoc.CreateElement("CurbReturnAlignments");
            m_xeMiscellaneousAlignments = xmlDoc.CreateElement("MiscellaneousAlignments");

            // associate them to the top level container
            m_xeAlignments.AppendChild(m_xeCenterlineAlignments);
            m_xeAlignments.AppendChild(m_xeOffsetAlignments);
            m_xeAlignments.AppendChild(m_xeCurbReturnAlignments);
            m_xeAlignments.AppendChild(m_xeMiscellaneousAlignments);

            // create the top level container
            m_xePipeNetworks = xmlDoc.CreateElement("PipeNetworks");
            m_xe.AppendChild(m_xePipeNetworks);

            m_xeViewFrameGroups = xmlDoc.CreateElement("ViewFrameGroups");
            m_xe.AppendChild(m_xeViewFrameGroups);

        }

        /// <summary>
        /// Meant to run after the collections are assigned. Empty kinds lose their container first,
        /// so the Alignments check sees only what is left; for example 2 centerline and 1 offset
        /// alignment drop CurbReturnAlignments and MiscellaneousAlignments and give Alignments
        /// Count="3". The empty catch blocks absorb the ArgumentException RemoveChild throws for a
        /// node that is no longer a child, so a repeated call does not throw.
        /// </summary>
        public void removeEmptyXmlNodes()
        {
            // Alignments
            if (m_clAlignments.Count == 0) { try { m_xeAlignments.RemoveChild(m_xeCenterlineAlignments); } catch { } }
            if (m_curbReturnAlignments.Count == 0) { try { m_xeAlignments.RemoveChild(m_xeCurbReturnAlignments); } catch { } }
            if (m_miscAlignments.Count == 0) { try { m_xeAlignments.RemoveChild(m_xeMiscellaneousAlignments); } catch { } }
            if (m_offsetAlignments.Count == 0) { try { m_xeAlignments.RemoveChild(m_xeOffsetAlignments); } catch { } }
            // Counts the remaining container elements, not alignments; zero means all four kinds
            // were empty.
            if (m_xeAlignments.ChildNodes.Count == 0)
            {
                try { m_xe.RemoveChild(m_xeAlignments); }
                catch { }
            }
            else
            {
                // The total across the four lists, while each kind container keeps its own Count
                // from its setter.
                int i = m_clAlignments.Count + m_curbReturnAlignments.Count
                    + m_miscAlignments.Count + m_offsetAlignments.Count;
                m_xeAlignments.SetAttribute("Count", i.ToString());
            }

            // Pipe Networks
            if (m_pipeNetworks.Count == 0) { try { m_xe.RemoveChild(m_xePipeNetworks); } catch { } }
            // Surfaces
            if (m_surfaces.Count == 0) { try { m_xe.RemoveChild(m_xeSurfaces); } catch { } }
            // ViewFrameGroups
            if (m_viewFrameGroups.Count == 0) { try { m_xe.RemoveChild(m_xeViewFrameGroups); } catch { } }
        }

        /// <summary>
        /// Reading always recomputes the total from the four lists, replacing any value set
        /// earlier; setting stores the value and writes it as Count on the ShortcutProject root,
        /// not on Alignments.
        /// </summary>
        public int AlignmentCount
        {
            get { m_iAlignmentCount = m_clAlignments.Count + m_curbReturnAlignments.Count 
                + m_miscAlignments.Count + m_offsetAlignments.Count;
                return m_iAlignmentCount; }
            set
            {
                m_iAlignmentCount = value;                
                m_xe.SetAttribute("Count", m_iAlignmentCount.ToString());
            }
        }

        /// <summary>
        /// Assigning a list stores it and rebuilds the Surfaces container: e.g. a list of three
        /// writes Count="3", removes every existing child and appends the three Surface elements in
        /// list order. An empty list returns early, leaving the previous children and Count in the
        /// XML.
        /// </summary>
        public List<ShortcutSurfaceInfo> Surfaces
        {
            get { return m_surfaces; }
            set
            {
                m_surfaces = value;
                if (m_surfaces.Count == 0) return;
                if (m_xeSurfaces == null)
                {
                    m_xeSurfaces = XmlDoc.CreateElement("Surfaces");
                    xml.AppendChild(m_xeSurfaces);
                }
                XmlElement xeCollection = m_xeSurfaces;
                List<ShortcutSurfaceInfo> myCollection = m_surfaces;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                // Removes the first child until none is left instead of walking ChildNodes
                // forward, since that live list shifts on each removal and a forward walk would
                // skip nodes.
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                // List order becomes document order for the Surface elements.
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Same rebuild as Surfaces for PipeNetwork elements: empty lists leave the XML untouched,
        /// non-empty ones replace all children and set Count.
        /// </summary>
        public List<ShortcutPipeNetworkInfo> PipeNetworks
        {
            get { return m_pipeNetworks; }
            set
            {
                m_pipeNetworks = value;
                if (m_pipeNetworks.Count == 0) return;
                if (m_xePipeNetworks == null)
                {
                    m_xePipeNetworks = XmlDoc.CreateElement("PipeNetworks");
                    xml.AppendChild(m_xePipeNetworks);
                }
                XmlElement xeCollection = m_xePipeNetworks;
                List<ShortcutPipeNetworkInfo> myCollection = m_pipeNetworks;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Writes only this container's Count and children; the combined alignment total on
        /// Alignments is written later by removeEmptyXmlNodes.
        /// </summary>
        public List<ShortcutCenterlineAlignmentInfo> CenterlineAlignments
        {
            get { return m_clAlignments; }
            set
            {
                m_clAlignments = value;
                // An empty list leaves the old children in place, but removeEmptyXmlNodes checks
                // this list, finds zero and removes the whole container.
                if (m_clAlignments.Count == 0) return;
                // The container created in the constructor sits under Alignments, so this null
                // branch is not taken for a constructed project.
                if(m_xeCenterlineAlignments==null)
                {
                    m_xeCenterlineAlignments = XmlDoc.CreateElement("CenterlineAlignments");
                    xml.AppendChild(m_xeCenterlineAlignments);
                }
                XmlElement xeCollection = m_xeCenterlineAlignments;
                List<ShortcutCenterlineAlignmentInfo> myCollection = m_clAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Curb return alignments follow the same rebuild as CenterlineAlignments, into the
        /// CurbReturnAlignments container.
        /// </summary>
        public List<ShortcutCurbReturnAlignmentInfo> CurbReturnAlignments
        {
            get { return m_curbReturnAlignments; }
            set
            {
                m_curbReturnAlignments = value;
                if (m_curbReturnAlignments.Count == 0) return;
                if (m_xeCurbReturnAlignments == null)
                {
                    m_xeCurbReturnAlignments = XmlDoc.CreateElement("CurbReturnAlignments");
                    xml.AppendChild(m_xeCurbReturnAlignments);
                }
                XmlElement xeCollection = m_xeCurbReturnAlignments;
                List<ShortcutCurbReturnAlignmentInfo> myCollection = m_curbReturnAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Same pattern for MiscellaneousAlignments; its Count counts only miscellaneous entries.
        /// </summary>
        public List<ShortcutMiscellaneousAlignmentInfo> MiscellaneousAlignments
        {
            get { return m_miscAlignments; }
            set
            {
                m_miscAlignments = value;
                if (m_miscAlignments.Count == 0) return;
                if (m_xeMiscellaneousAlignments == null)
                {
                    m_xeMiscellaneousAlignments = XmlDoc.CreateElement("MiscellaneousAlignments");
                    xml.AppendChild(m_xeMiscellaneousAlignments);
                }
                XmlElement xeCollection = m_xeMiscellaneousAlignments;
                List<ShortcutMiscellaneousAlignmentInfo> myCollection = m_miscAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Same pattern for OffsetAlignments; assigning replaces, never merges with, earlier
        /// children.
        /// </summary>
        public List<ShortcutOffsetAlignmentInfo> OffsetAlignments
        {
            get { return m_offsetAlignments; }
            set
            {
                m_offsetAlignments = value;
                if (m_offsetAlignments.Count == 0) return;
                if (m_xeOffsetAlignments == null)
                {
                    m_xeOffsetAlignments = XmlDoc.CreateElement("OffsetAlignments");
                    xml.AppendChild(m_xeOffsetAlignments);
                }
                XmlElement xeCollection = m_xeOffsetAlignments;
                List<ShortcutOffsetAlignmentInfo> myCollection = m_offsetAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// ViewFrameGroup elements are rebuilt the same way under ViewFrameGroups, the last
        /// container in root order.
        /// </summary>
        public List<ShortcutViewFrameGroupInfo> ViewFrameGroups
        {
            get { return m_viewFrameGroups; }
            set
            {
                m_viewFrameGroups = value;
                if (m_viewFrameGroups.Count == 0) return;
                if (m_xeViewFrameGroups == null)
                {
                    m_xeViewFrameGroups = XmlDoc.CreateElement("ViewFrameGroups");
                    xml.AppendChild(m_xeViewFrameGroups);
                }
                XmlElement xeCollection = m_xeViewFrameGroups;
                List<ShortcutViewFrameGroupInfo> myCollection = m_viewFrameGroups;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

    }

    /// <summary>
    /// This class defines a shortcut in the object enabler for the
    /// project to reference a given surface.
    /// </summary>
    public class ShortcutSurfaceInfo : ShortcutInfo
    {
        /// <summary>
        /// Surface element, which the project's Surfaces setter appends under Surfaces.
        /// </summary>
        public ShortcutSurfaceInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Surface");
        }
    }

    public class ShortcutViewFrameGroupInfo : ShortcutInfo
    {
        /// <summary>
        /// ViewFrameGroup element for the project's ViewFrameGroups container.
        /// </summary>
        public ShortcutViewFrameGroupInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("ViewFrameGroup");
        }
    }

    /// <summary>
    /// This is a container for a site which itself contains alignments, parcels and/or feature lines.
    /// </summary>
    public class SiteInfo : BaseInfo
    {
        /// <summary>
        /// Only Alignments and its four kind containers exist from construction; Parcels and
        /// FeatureLines elements are created only once a list is assigned, either from the
        /// constructor arguments or later through the setters.
        /// </summary>
        private XmlElement m_xeAlignments;
        private XmlElement m_xeCenterlineAlignments;
        private XmlElement m_xeOffsetAlignments;
        private XmlElement m_xeCurbReturnAlignments;
        private XmlElement m_xeMiscellaneousAlignments;
        private XmlElement m_xeParcels;
        private XmlElement m_xeFeatureLines;
        private List<CenterlineAlignmentInfo> m_clAlignments = new List<CenterlineAlignmentInfo>();
        private List<OffsetAlignmentInfo> m_offsetAlignments = new List<OffsetAlignmentInfo>();
        private List<CurbReturnAlignmentInfo> m_curbReturnAlignments = new List<CurbReturnAlignmentInfo>();
        private List<MiscellaneousAlignmentInfo> m_miscAlignments = new List<MiscellaneousAlignmentInfo>();
        private List<ParcelInfo> m_parcels = new List<ParcelInfo>();
        private List<FeatureLineInfo> m_featurelines = new List<FeatureLineInfo>();

        /// <summary>
        /// XmlDoc is never set here; the Parcels and FeatureLines setters use xml.OwnerDocument,
        /// which is xmlDoc since xml was created from it. parcelInfos and featureLineInfos must not
        /// be null, as setCollections reads their Count.
        /// </summary>
        public SiteInfo(ref XmlDocument xmlDoc,
            string sName, string sDescription, string sStyle, List<ParcelInfo> parcelInfos, List<FeatureLineInfo> featureLineInfos
            , string sDrawing)
        {


            // Created first because the containers below are appended to it.
            xml = xmlDoc.CreateElement("Site");

            m_xeAlignments = xmlDoc.CreateElement("Alignments");
            xml.AppendChild(m_xeAlignments);

            m_xeCenterlineAlignments = xmlDoc.CreateElement("CenterlineAlignments");
            m_xeOffsetAlignments = xmlDoc.CreateElement("OffsetAlignments");
            m_xeCurbReturnAlignments = xmlDoc.CreateElement("CurbReturnAlignments");
            m_xeMiscellaneousAlignments = xmlDoc.CreateElement("MiscellaneousAlignments");

            // Fixed order inside Alignments: centerline, offset, curb return, miscellaneous.
            m_xeAlignments.AppendChild(m_xeCenterlineAlignments);
            m_xeAlignments.AppendChild(m_xeOffsetAlignments);
            m_xeAlignments.AppendChild(m_xeCurbReturnAlignments);
            m_xeAlignments.AppendChild(m_xeMiscellaneousAlignments);

            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;
            this.Drawing = sDrawing;
            setCollections(ref xmlDoc, parcelInfos, featureLineInfos);
        }

        /// <summary>
        /// Each container is created and appended before the property is assigned, so the setter's
        /// null branch is skipped; Parcels then FeatureLines follow Alignments in the Site element.
        /// An empty list creates nothing and the default empty list stays in place.
        /// </summary>
        private void setCollections(ref XmlDocument xmlDoc, 
            List<ParcelInfo> parcelInfos, List<FeatureLineInfo> featureLineInfos)
        {
            // PARCELS
            if (parcelInfos.Count > 0)
            {
                // create the container
                this.m_xeParcels = xmlDoc.CreateElement("Parcels");
                xml.AppendChild(m_xeParcels);
                Parcels = parcelInfos;
            }

            // FeatureLines
            if (featureLineInfos.Count > 0)
            {
                // create the container
                this.m_xeFeatureLines = xmlDoc.CreateElement("FeatureLines");
                xml.AppendChild(m_xeFeatureLines);
                FeatureLines = featureLineInfos;
            }

        }

        /// <summary>
        /// Call at most once: unlike the project version there is no catch, and RemoveChild throws
        /// ArgumentException for a container already removed. Parcels and FeatureLines are not
        /// pruned here. Example: only 1 curb return alignment leaves Alignments with one child and
        /// Count="1".
        /// </summary>
        public void removeEmptyXmlNodes()
        {
            if (m_clAlignments.Count == 0) m_xeAlignments.RemoveChild(m_xeCenterlineAlignments);
            if (m_curbReturnAlignments.Count == 0) m_xeAlignments.RemoveChild(m_xeCurbReturnAlignments);
            if (m_miscAlignments.Count == 0) m_xeAlignments.RemoveChild(m_xeMiscellaneousAlignments);
            if (m_offsetAlignments.Count == 0) m_xeAlignments.RemoveChild(m_xeOffsetAlignments);

            if (m_xeAlignments.ChildNodes.Count == 0) xml.RemoveChild(m_xeAlignments);
            else
            {
                int i = m_clAlignments.Count + m_curbReturnAlignments.Count
                    + m_miscAlignments.Count + m_offsetAlignments.Count;
                m_xeAlignments.SetAttribute("Count", i.ToString());
            }
        }

        /// <summary>
        /// No empty-list check here: an empty list writes Count="0" and clears the container, which
        /// stays until removeEmptyXmlNodes removes it. A null value throws when Count is read.
        /// </summary>
        public List<CenterlineAlignmentInfo> CenterlineAlignments
        {
            get { return m_clAlignments; }
            set
            {
                m_clAlignments = value;
                XmlElement xeCollection = m_xeCenterlineAlignments;
                List<CenterlineAlignmentInfo> myCollection = m_clAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Same rebuild into OffsetAlignments, also without an early return for empty lists.
        /// </summary>
        public List<OffsetAlignmentInfo> OffsetAlignments
        {
            get { return m_offsetAlignments; }
            set
            {
                m_offsetAlignments = value;
                XmlElement xeCollection = m_xeOffsetAlignments;
                List<OffsetAlignmentInfo> myCollection = m_offsetAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Curb return alignments rebuild the CurbReturnAlignments container the same way.
        /// </summary>
        public List<CurbReturnAlignmentInfo> CurbReturnAlignments
        {
            get { return m_curbReturnAlignments; }
            set
            {
                m_curbReturnAlignments = value;
                XmlElement xeCollection = m_xeCurbReturnAlignments;
                List<CurbReturnAlignmentInfo> myCollection = m_curbReturnAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Miscellaneous alignments rebuild their container the same way.
        /// </summary>
        public List<MiscellaneousAlignmentInfo> MiscellaneousAlignments
        {
            get { return m_miscAlignments; }
            set
            {
                m_miscAlignments = value;
                XmlElement xeCollection = m_xeMiscellaneousAlignments;
                List<MiscellaneousAlignmentInfo> myCollection = m_miscAlignments;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                XmlNode node = xeCollection.FirstChild;
                while (node != null)
                {
                    xeCollection.RemoveChild(node);
                    node = xeCollection.FirstChild;
                }
                for (int i = 0; i < myCollection.Count; i++)
                {
                    xeCollection.AppendChild(myCollection[i].xml);
                }
            }
        }

        /// <summary>
        /// Creates the Parcels container from xml.OwnerDocument if it is missing, so assigning
        /// after construction also works. With no empty check, assigning an empty list leaves a
        /// Parcels element with Count="0", which removeEmptyXmlNodes does not remove.
        /// </summary>
        public List<ParcelInfo> Parcels
        {
            get { return m_parcels; }
            set
            {
                m_parcels = value;
                if (m_xeParcels == null)
                {
                    m_xeParcels = xml.OwnerDocument.CreateElement("Parcels");
                    xml.AppendChild(m_xeParcels);
                }
                XmlElement xeCollection = m_xeParcels;
                List<ParcelInfo> myCollection = m_parcels;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                clearXmlElements(ref xeCollection);
                foreach(ParcelInfo info in myCollection)
                {
                    xeCollection.AppendChild(info.xml);
                }
            }
        }

        /// <summary>
        /// Same as Parcels for FeatureLines; the container is appended after whatever children the
        /// Site element already has.
        /// </summary>
        public List<FeatureLineInfo> FeatureLines
        {
            get { return m_featurelines; }
            set
            {
                m_featurelines = value;
                if (m_xeFeatureLines == null)
                {
                    m_xeFeatureLines = xml.OwnerDocument.CreateElement("FeatureLines");
                    xml.AppendChild(m_xeFeatureLines);
                }
                XmlElement xeCollection = m_xeFeatureLines;
                List<FeatureLineInfo> myCollection = m_featurelines;
                xeCollection.SetAttribute("Count", myCollection.Count.ToString());
                clearXmlElements(ref xeCollection);
                foreach (FeatureLineInfo info in myCollection)
                {
                    xeCollection.AppendChild(info.xml);
                }
            }
        }
    }
    /// <summary>
    /// Structure element whose string properties each mirror their value into a same-named
    /// attribute; fields default to empty strings, and an attribute appears only after its setter
    /// runs.
    /// </summary>
    public class StructureInfo : BaseInfo
    {
        private string m_sRefAlignment = "";
        private string m_sRefSurface = "";
        private string m_sNetwork = "";
        private string m_sRuleSet = "";
        private string m_sId = "";
        /// <summary>
        /// Writes ReferenceAlignment and ReferenceSurface attributes even when the arguments are
        /// empty, producing empty-valued attributes; Network, RuleSet and Id stay unset until
        /// assigned.
        /// </summary>
        public StructureInfo(ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle, 
            string sRefAlignment, string sRefSurface, string sDrawing)
        {
            XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Structure");
            this.Name = sName;
            this.Description = sDescription;
            this.Style = sStyle;

            this.Drawing = sDrawing;
            this.ReferenceAlignment = sRefAlignment;
            this.ReferenceSurface = sRefSurface;
        }
        /// <summary>
        /// Creates a bare Structure element with none of the attributes below.
        /// </summary>
        public StructureInfo(ref XmlDocument xmlDoc)
        {
            this.XmlDoc = xmlDoc;
            xml = xmlDoc.CreateElement("Structure");
        }
        public string ReferenceAlignment
        {
            get { return m_sRefAlignment; }
            set
            {
                m_sRefAlignment = value;
                xml.SetAttribute("ReferenceAlignment", m_sRefAlignment);
            }
        }
        public string ReferenceSurface
        {
            get { return m_sRefSurface; }
            set
            {
                m_sRefSurface = value;
                xml.SetAttribute("ReferenceSurface", m_sRefSurface);
            }
        }
        public string Network
        {
            get { return m_sNetwork; }
            set
            {
                m_sNetwork = value;
                xml.SetAttribute("Network", m_sNetwork);
            }
        }
        public string RuleSet
        {
            get { return m_sRuleSet; }
            set
            {
                m_sRuleSet = value;
                xml.SetAttribute("RuleSet", m_sRuleSet);
            }
        }
        /// <summary>
        /// SetAttribute replaces an existing value, so assigning Id twice leaves a single Id
        /// attribute holding the latest value.
        /// </summary>
        public string Id
        {
            get { return m_sId; }
            set
            {
                m_sId = value;
                xml.SetAttribute("Id", m_sId);
            }
        }
    }

}
