/*
 * Lists the kinds of survey angle, including azimuth and four quadrant bearings, matched by GUID
 * to the COM enum.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Survey
{
	[TypeIdentifier("E9380001-0088-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyAngleType")]
	[Guid("E9380057-0088-4186-8DF9-3D5372B7DC57")]
	public enum AeccSurveyAngleType
	{
		/// <summary>
		/// The explicit start at 1 makes Deflection 2 and BearingNW 9, so 0 matches no member.
		/// </summary>
		aeccSurveyAngleTypeAngle = 1,
		aeccSurveyAngleTypeDeflection,
		aeccSurveyAngleTypeFace1Angle,
		aeccSurveyAngleTypeFace2Angle,
		aeccSurveyAngleTypeAzimuth,
		aeccSurveyAngleTypeBearingNE,
		aeccSurveyAngleTypeBearingSE,
		aeccSurveyAngleTypeBearingSW,
		aeccSurveyAngleTypeBearingNW
	}
}
