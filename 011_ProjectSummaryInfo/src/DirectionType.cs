public class DirectionType
{
    public const uint kAzimuth = 0;         // Azimuth
    public const uint kBearing_NE = 1;    // bearing NE
    public const uint kBearing_SE = 2;    // bearing SE
    public const uint kBearing_SW = 3;    // bearing SW
    public const uint kBearing_NW = 4;    // bearing NW
    public const uint kNone = 5;    // none
}
