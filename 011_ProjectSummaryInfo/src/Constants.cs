/// <summary>
/// Unit factors used by ConvertAngle and ConvertDistance.
/// </summary>
internal static class Constants
{
    public const double RadianPerDegree = System.Math.PI / 180.0;
    public const double GradianPerRadian = 200.0 / System.Math.PI;
    public const double MilPerRadian = 3200.0 / System.Math.PI;
    /// <summary>
    /// A full circle is 6400 mils and 400 gradians, so this ratio is 16.
    /// </summary>
    public const double MilPerGradian = 6400.0 / 400.0;
    public const double MeterPerInternationalFoot = 0.3048;
    public const double MeterPerUSFoot = 1200.0 / 3937.0;
    /// <summary>
    /// Matches the US foot: 12 inches divided by 1200/3937 m gives 39.37.
    /// </summary>
    public const double InchesPerMeter = 39.37;
}
