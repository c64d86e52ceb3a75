/*
 * Enumerates survey angle types. The first member is set to 1 and each later one adds 1, so
 * Deflection is 2, Azimuth is 5 and BearingNW is 9.
 */
using System;
using System.Runtime.InteropServices;

using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AEC.Interop.Base;

namespace Autodesk.AECC.Interop.Survey
{
	[Guid("E9380057-0084-4186-8DF9-3D5372B7DC57")]
	[TypeIdentifier("E9380001-0084-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyAngleType")]
	public enum AeccSurveyAngleType
	{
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
