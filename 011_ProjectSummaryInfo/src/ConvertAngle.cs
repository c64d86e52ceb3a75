/*
 * Static conversions between the angle units coded in AngleUnit. Each to... method switches on the
 * input's unit and returns the value in the target unit. A code with no case, including
 * AngleUnit.None and the target unit itself where it is not listed, comes back unchanged.
 * Degrees-minutes-seconds values are packed as DDD.MMSS doubles, and conversions to or from that
 * form pass through decimal degrees.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AECC.Interop.UiSurvey;
using Autodesk.AECC.Interop.Survey;
using System.Windows.Forms;
using System.Resources;


public sealed class ConvertAngle
{
    //***************************************************************************
    //
    //  Public Methods
    //
    public static double toDecimalDegrees(double dAngle, uint kAngleUnit)
    {
        switch (kAngleUnit)
        {
            case AngleUnit.DegreesMinutesSeconds:
                // Unpacks DDD.MMSS. For 12.3045, iDegrees is 12, and 0.3045 * 100 rounded to 9
                // places is 30.45, truncated to 30 minutes. Seconds are 10000 * (12.3045 - 12 -
                // 0.30) = 45, so the result is 12 + 30/60 + 45/3600 = 12.5125.
                int iDegrees = (int)dAngle;
                // Rounding before the int cast absorbs binary error, so a fraction stored as
                // 0.29999... still yields 30 minutes rather than 29.
                int iMinutes = (int)Math.Round((dAngle - iDegrees) * 100, 9);
                double dSeconds = 10000 * (dAngle - iDegrees - (iMinutes / 100.00));
                double dMinutesInDegrees = iMinutes / 60.00;
                double dSecondsInDegrees = dSeconds / 3600.00;
                dAngle = iDegrees + (dMinutesInDegrees + dSecondsInDegrees);
                break;

            case AngleUnit.Gradians:
                dAngle /= 400.00 / 360.00;		// Gradian ==> Decimal Degrees
                break;

            case AngleUnit.Radians:
                dAngle /= Constants.RadianPerDegree;		// Radian ==> Decimal Degrees
                break;

            case AngleUnit.Mils:
                dAngle /= 6400.00 / 360.00;		    // Mils ==> Decimal Degrees
                break;
        }

        return dAngle;
    }
    public static double toRadians(double dAngle, uint kAngleUnit)
    {

        // DMS input is unpacked to decimal degrees first and then divided like plain degrees;
        // Radians input, like any unlisted code, passes through unchanged.
        switch (kAngleUnit)
        {
            case AngleUnit.DecimalDegrees:
                dAngle /= 57.29577951308232;		// decimal degrees ==> Radian
                break;

            case AngleUnit.DegreesMinutesSeconds:
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, AngleUnit.DegreesMinutesSeconds);
                dAngle /= 57.29577951308232;		// decimal degrees ==> Radian
                break;

            case AngleUnit.Gradians:
                dAngle /= Constants.GradianPerRadian;		// Gradian ==> Radian
                break;

            case AngleUnit.Mils:
                dAngle /= Constants.MilPerRadian;		// Mils ==> Radian
                break;

            case AngleUnit.Radians:
                break;
        }

        return dAngle;
    }

    public static double toDegreesMinutesSeconds(double dAngle, uint kAngleUnit)
    {
        switch (kAngleUnit)
        {
            case AngleUnit.DecimalDegrees:
                // Packs decimal degrees into DDD.MMSS. 12.5125 gives 12 degrees; 0.5125 * 60 =
                // 30.75 gives 30 minutes, and 0.75 * 60 gives 45 seconds, returned as 12 + 0.30 +
                // 0.0045 = 12.3045. A negative input stays negative in every part because the int
                // casts truncate toward zero.
                int iDegrees = (int)dAngle;
                double dFraction = dAngle - iDegrees;
                double dMinutes = dFraction * 60;
                int iMinutes = (int)dMinutes;
                double dSeconds = (dMinutes - iMinutes) * 60;
                dAngle = iDegrees + ((iMinutes / 100.00) + (dSeconds / 10000.00));
                break;

            case AngleUnit.Gradians:
                dAngle /= 400.00 / 360.00;		// Gradian ==> decimal degrees
                // Other units are first reduced to decimal degrees and then packed through the
                // DecimalDegrees case above.
                dAngle = toDegreesMinutesSeconds(dAngle, AngleUnit.DecimalDegrees);
                break;

            case AngleUnit.Radians:
                dAngle /= Constants.RadianPerDegree;		// Radian ==> decimal degrees
                dAngle = toDegreesMinutesSeconds(dAngle, AngleUnit.DecimalDegrees);
                break;

            case AngleUnit.Mils:
                dAngle /= 6400.00 / 360.00;		// Mils ==> Decimal Degrees
                dAngle = toDegreesMinutesSeconds(dAngle, AngleUnit.DecimalDegrees);
                break;
        }

        return dAngle;

    }
    public static double toGradians(double dAngle, uint kAngleUnit)
    {
        switch (kAngleUnit)
        {
            case AngleUnit.DecimalDegrees:
                dAngle *= 400.00 / 360.00;		// decimal degrees ==> Gradian
                break;

            case AngleUnit.DegreesMinutesSeconds:
                // Packed DMS must be unpacked before scaling; scaling 12.3045 directly would treat
                // its minutes and seconds digits as a decimal fraction of a degree.
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, AngleUnit.DegreesMinutesSeconds);
                dAngle *= 400.00 / 360.00;		// decimal degrees ==> Gradian
                break;

            case AngleUnit.Radians:
                dAngle /= 0.015707963267948967;		// Radian ==> Gradian
                break;

            case AngleUnit.Mils:
                dAngle /= Constants.MilPerGradian;		    // Mils ==> Gradian
                break;
        }

        return dAngle;
    }

    public static double toMils(double dAngle, uint kAngleUnit)
    {
        switch (kAngleUnit)
        {
            case AngleUnit.DecimalDegrees:
                dAngle *= 6400.00 / 360.00;		// decimal degrees ==> Mils
                break;

            case AngleUnit.DegreesMinutesSeconds:
                dAngle = ConvertAngle.toDecimalDegrees(dAngle, AngleUnit.DegreesMinutesSeconds);
                dAngle *= 6400.00 / 360.00;		// decimal degrees ==> Mils
                break;

            case AngleUnit.Gradians:
                dAngle *= Constants.MilPerGradian;		// Gradian ==> Mils
                break;

            case AngleUnit.Radians:
                dAngle /= 0.0009817477042468104;		// Radian ==> Mils
                break;

            case AngleUnit.Mils:
                break;
        }

        return dAngle;
    }
}
