/// <summary>
/// Holds one angle, always stored in radians: the constructor and setAngle convert the input
/// through ConvertAngle.toRadians, and each getter converts the stored radians back to the
/// requested unit. A unit code outside the five handled cases, such as AngleUnit.None, keeps the
/// previous value, which is 0 after the default constructor.
/// </summary>
public class Angle
{
    protected double
    m_dAngle;       // current angle in radian             

    //***************************************************************************
    //
    //  Public Methods
    //
    public Angle()
    {
        m_dAngle = 0.00;
    }

    public Angle(double dAngle, uint kAngleUnit)
    {
        setAngle(dAngle, kAngleUnit);
    }

    public void setAngle(double dAngle, uint kAngleUnit)
    {
        switch (kAngleUnit)
        {
            // Unrecognised unit codes land here and leave m_dAngle unchanged rather than storing
            // an unconverted number.
            default:
                break;

            case AngleUnit.DecimalDegrees:
                m_dAngle = ConvertAngle.toRadians(dAngle, kAngleUnit);
                break;

            case AngleUnit.DegreesMinutesSeconds:
                m_dAngle = ConvertAngle.toRadians(dAngle, kAngleUnit);
                break;

            case AngleUnit.Gradians:
                m_dAngle = ConvertAngle.toRadians(dAngle, kAngleUnit);
                break;

            case AngleUnit.Radians:
                m_dAngle = ConvertAngle.toRadians(dAngle, kAngleUnit);
                break;

            case AngleUnit.Mils:
                m_dAngle = ConvertAngle.toRadians(dAngle, kAngleUnit);
                break;
        }
    }
    public double getAngleRadians()
    {
        return m_dAngle;
    }
    public double getAngleDegreesMinutesSeconds()
    {
        // Returns the packed DDD.MMSS form, so 12°30'45" comes back as 12.3045, not 12.5125.
        return ConvertAngle.toDegreesMinutesSeconds(m_dAngle, AngleUnit.Radians);
    }
    public double getAngleDecimalDegrees()
    {
        return ConvertAngle.toDecimalDegrees(m_dAngle, AngleUnit.Radians);
    }
    public double getAngleGradians()
    {
        return ConvertAngle.toGradians(m_dAngle, AngleUnit.Radians);
    }
    public double getAngleMils()
    {
        return ConvertAngle.toMils(m_dAngle, AngleUnit.Radians);
    }
}
