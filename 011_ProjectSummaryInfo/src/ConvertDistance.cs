/// <summary>
/// Static length conversions between meters, international feet and US feet, chosen by the
/// DistanceUnit code of the input. Each method scales by Constants factors. It returns the input
/// unchanged when the code already matches the target or is None.
/// </summary>
public sealed class ConvertDistance
{
    public static double toMeters(double dDistance, uint kDistanceUnit)
    {
        switch (kDistanceUnit)
        {
            case DistanceUnit.InternationalFoot:
                dDistance *= Constants.MeterPerInternationalFoot;
                break;

            case DistanceUnit.USFoot:
                dDistance *= Constants.MeterPerUSFoot;
                break;

            // Meters has no case here, so metric input, like None, falls through unchanged.
            case DistanceUnit.None:
                break;
        }
        return dDistance;
    }

    public static double toInternationalFoot(double dDistance, uint kDistanceUnit)
    {
        switch (kDistanceUnit)
        {
            case DistanceUnit.Meters:
                dDistance /= Constants.MeterPerInternationalFoot;
                break;

            case DistanceUnit.USFoot:
                // Goes through meters: US feet to meters, then meters to international feet.
                dDistance = dDistance * Constants.MeterPerUSFoot / Constants.MeterPerInternationalFoot;
                break;

            case DistanceUnit.InternationalFoot:
                break;

            case DistanceUnit.None:
                break;
        }

        return dDistance;
    }

    public static double toUSFoot(double dDistance, uint kDistanceUnit)
    {

        switch (kDistanceUnit)
        {
            case DistanceUnit.Meters:
                dDistance /= Constants.MeterPerUSFoot;
                break;

            case DistanceUnit.InternationalFoot:
                // Goes through meters: feet to meters, meters to inches, then 12 inches per foot.
                dDistance = dDistance * Constants.MeterPerInternationalFoot * Constants.InchesPerMeter / 12.00;
                break;

            case DistanceUnit.None:
                break;

            case DistanceUnit.USFoot:
                break;
        }
        return dDistance;
    }
}
