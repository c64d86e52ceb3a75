/*
 * Declares the survey unit and angle enumerations exchanged with the host over COM. Each value is
 * the number the host reads, so entries must keep their values and order. The first three enums
 * count up from an explicit 1, so Bearings is 1 and NorthAzimuths is 3, while
 * AeccSurveyDirectionType has no initializer and starts at 0.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Survey
{
[Guid("E9380053-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E9380001-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyAngleUnit")]
public enum AeccSurveyAngleUnit
{
	aeccSurveyAngleUnitDegreeDMS = 1,
	aeccSurveyAngleUnitDecimalDegree = 2,
	aeccSurveyAngleUnitGrads = 3,
	aeccSurveyAngleUnitMils = 4,
	aeccSurveyAngleUnitRadians = 5
}
[Guid("E9380054-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E9380001-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyDirectionUnit")]
public enum AeccSurveyDirectionUnit
{
	aeccSurveyDirectionUnitBearings = 1,
	aeccSurveyDirectionUnitSouthAzimuths,
	aeccSurveyDirectionUnitNorthAzimuths
}
[Guid("E9380057-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E9380001-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyAngleType")]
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
[Guid("E9380063-0082-4186-8DF9-3D5372B7DC57")]
[TypeIdentifier("E9380001-0082-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyDirectionType")]
public enum AeccSurveyDirectionType
{
	/// <summary>
	/// Starts at 0, so BearingNE is 0 here but 6 in AeccSurveyAngleType; the two cannot be cast
	/// into each other directly.
	/// </summary>
	aeccSurveyDirectionTypeBearingNE,
	aeccSurveyDirectionTypeBearingSE,
	aeccSurveyDirectionTypeBearingSW,
	aeccSurveyDirectionTypeBearingNW,
	aeccSurveyDirectionTypeAzimuth
}

}
