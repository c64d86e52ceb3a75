public class AngleType
{
    public const uint kAngle = 0;         // angle
    public const uint kDefelction = 1;    // deflection
    public const uint kFace1Angle = 2;    // face 1 angle
    public const uint kFace2Angle = 3;    // face 2 angle
    public const uint kAzimuth = 4;       // azimuth
    public const uint kBearing_NE = 5;    // bearing NE
    public const uint kBearing_SE = 6;    // bearing SE
    public const uint kBearing_SW = 7;    // bearing SW
    public const uint kBearing_NW = 8;    // bearing NW
    public const uint kNone = 9;    // none
}
