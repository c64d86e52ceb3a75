/*
 * Marks an alignment as an offset alignment by its type alone. The constructor forwards the
 * document, the names, the reference flag, the three child lists and the drawing unchanged to
 * AlignmentInfo and does nothing else.
 */
using System.Xml;

namespace ProjectSummaryInfo
{
	public class OffsetAlignmentInfo : AlignmentInfo
	{
        public OffsetAlignmentInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle,
            bool bIsReference,
            System.Collections.Generic.List<ProfileInfo> profInfos, System.Collections.Generic.List<ProfileViewInfo> pvInfos, System.Collections.Generic.List<SampleLineGroupInfo> slgInfos, string sDrawing):
            base (ref xmlDoc, sName, sDescription, sStyle, bIsReference, profInfos, pvInfos, slgInfos, sDrawing)
		{
        }
    }// public class OffsetAlignmentInfo : AlignmentInfo
}
