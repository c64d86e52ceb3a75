/// <summary>
/// Represents a direction between two survey points, identified by number and by name. The value is
/// held in radians with a DirectionType code. The get/set methods back the p-prefixed properties.
/// pDirectionType goes through the virtual type methods, so a subclass override also changes what
/// that property reads and writes.
/// </summary>
public class Direction
{
    //***************************************************************************
    //
    //  Private members
    //
    private uint
        m_iAtNumber,        // at point number
        m_iToNumber,        // to point number
        m_iDirectionType;   // Direction type

    private string
        m_sAtName,          // the at point's name
        m_sToName;          // the to point's name

    private double
        m_dDirection;      // direction in Radian

    //***************************************************************************
    //
    //  Public Methods
    //
    public Direction()
    {
        m_iAtNumber = 0;
        m_iToNumber = 0;
        m_sAtName = "";
        m_sToName = "";
        // Until a setter runs, the direction holds SurveyConstants.kNullValue and the type is
        // azimuth.
        m_dDirection = SurveyConstants.kNullValue;      // direction in Radian
        m_iDirectionType = DirectionType.kAzimuth;  // dirction type
    }
    public void setAtNumber(uint iAtNumber)
    {
        m_iAtNumber = iAtNumber;
    }

    public uint getAtNumber()
    {
        return m_iAtNumber;
    }

    public uint pAtNumber
    {
       get { return getAtNumber();  }
       set { setAtNumber(value);  }
    }

    public void setToNumber(uint iToNumber)
    {
        m_iToNumber = iToNumber;
    }

    public uint getToNumber()
    {
        return m_iToNumber;
    }

    public uint pToNumber
    {
        get { return getToNumber(); }
        set { setToNumber(value); }
    }

    public void setAtName(string sAtName)
    {
        m_sAtName = sAtName;
    }

    public string getAtName()
    {
        return m_sAtName;
    }

    public string pAtName
    {
        get { return getAtName(); }
        set { setAtName(value); }
    }

    public void setToName(string sToName)
    {
        m_sToName = sToName;
    }

    public string getToName()
    {
        return m_sToName;
    }

    public string pToName
    {
        get { return getToName(); }
        set { setToName(value); }
    }

    public void setDirection(double dDirection)
    {
        // Stores the value as given with no unit conversion, so callers must pass radians;
        // setAngle is the converting alternative.
        m_dDirection = dDirection;
    }

    public virtual void setAngle(double dDirection, uint nAngleUnit)
    {
        // Converts from the given AngleUnit to radians; a code toRadians does not handle, such as
        // None, stores the number unchanged.
        m_dDirection = ConvertAngle.toRadians(dDirection, nAngleUnit);
    }

    public double getDirection()
    {
        return m_dDirection;
    }

    public double pDirection
    {
        get { return getDirection(); }
        // The property setter takes radians directly, like setDirection.
        set { setDirection(value); }
    }

    public virtual uint getDirectionType()
    {
        return m_iDirectionType;
    }

    public virtual void setDirectionType(uint iDirectionType)
    {
        m_iDirectionType = iDirectionType;
    }

    public uint pDirectionType
    {
        get { return getDirectionType(); }
        set { setDirectionType(value); }
    }

    // end class Direction
}
