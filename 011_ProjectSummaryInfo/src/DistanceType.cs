public class DistanceType
{
    public const uint kSlope = 0;         // slope distance
    public const uint kHorizontal = 1;    // horizontal distance
    public const uint kNone = 2;    // none of above
}
