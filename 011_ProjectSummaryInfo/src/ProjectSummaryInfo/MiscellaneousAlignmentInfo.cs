/*
 * Marks an alignment as miscellaneous by its type alone. The constructor adds nothing and passes
 * every argument, including the profile, profile view and sample line group lists, unchanged to
 * AlignmentInfo.
 */
using System.Xml;
using System.Collections.Generic;

namespace ProjectSummaryInfo
{
	public class MiscellaneousAlignmentInfo : AlignmentInfo
	{
        public MiscellaneousAlignmentInfo (ref XmlDocument xmlDoc, string sName, string sDescription, string sStyle,
            bool bIsReference, 
            List<ProfileInfo> profInfos, List<ProfileViewInfo> pvInfos, List<SampleLineGroupInfo> slgInfos, string sDrawing):
            base (ref xmlDoc, sName, sDescription, sStyle, bIsReference, profInfos, pvInfos, slgInfos, sDrawing)
		{
        }
    }// public class MiscellaneousAlignmentInfo : AlignmentInfo
}
