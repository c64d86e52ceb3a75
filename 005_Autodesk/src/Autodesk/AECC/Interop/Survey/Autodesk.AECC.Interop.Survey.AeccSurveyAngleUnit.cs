/*
 * Lists survey angle units, matched by GUID type equivalence to the COM enum.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AECC.Interop.Survey
{
	[TypeIdentifier("E9380001-0088-4186-8DF9-3D5372B7DC57", "Autodesk.AECC.Interop.Survey.AeccSurveyAngleUnit")]
	[Guid("E9380053-0088-4186-8DF9-3D5372B7DC57")]
	public enum AeccSurveyAngleUnit
	{
		/// <summary>
		/// Numbering starts at 1, so Radians is 5 and the default value 0 has no name.
		/// </summary>
		aeccSurveyAngleUnitDegreeDMS = 1,
		aeccSurveyAngleUnitDecimalDegree,
		aeccSurveyAngleUnitGrads,
		aeccSurveyAngleUnitMils,
		aeccSurveyAngleUnitRadians
	}
}
