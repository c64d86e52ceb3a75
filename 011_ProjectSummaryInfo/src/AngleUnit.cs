public sealed class AngleUnit
{
    public const uint Radians = 0;           // angle Radians
    public const uint DecimalDegrees = 1;    // angle DecimalDegrees
    public const uint DegreesMinutesSeconds = 2;        // Degrees, Minutes, Seconds
    public const uint Gradians = 3;        // Gradians
    public const uint Mils = 4;        // Mils
    public const uint None = 5;        // None
}
