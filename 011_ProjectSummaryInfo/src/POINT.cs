/*
 * SurveyPoint holds one survey point's number, name, grid coordinates, standard errors, latitude
 * and longitude, a geodetic flag, a point type, a list of comment strings and a table of
 * user-defined properties keyed by name. Each value has a get/set method pair, and a p-prefixed
 * property wraps that pair. Every double field starts at SurveyConstants.kNullValue, so unset
 * fields read back as -1e20 rather than 0. The last three classes only declare fixed UInt32 codes.
 * Nothing in SurveyPoint checks that setPointType receives one of those codes.
 */
using System;
using System.Collections;

/// <summary>
/// Summary description for SurveyConstants
/// </summary>
public class SurveyConstants
{
    /// <summary>
    /// The constructor gives every double field of SurveyPoint this value: coordinates, standard
    /// errors, latitude and longitude.
    /// </summary>
    public const double kNullValue = -1e20;

    public SurveyConstants()
    {
        // default constructor
    }
} //end SurveyConstants

/// <summary>
/// Summary description for SurveyPoint
/// </summary>
public class SurveyPoint
{
    /// <summary>
    /// Strings start empty rather than null. The comment list and the property table are created
    /// here, so addComment and setUDP work straight away.
    /// </summary>
    public SurveyPoint()
    {
        m_iPointNumber = 0;
        m_sName = "";
        m_dEasting = SurveyConstants.kNullValue;
        m_dNorthing = SurveyConstants.kNullValue;
        m_dElevation = SurveyConstants.kNullValue;
        m_dEastingStandardError = SurveyConstants.kNullValue;
        m_dNorthingStandardError = SurveyConstants.kNullValue;
        m_dElevationStandardError = SurveyConstants.kNullValue;
        m_sDescription = "";
        m_dLatitude = SurveyConstants.kNullValue;
        m_dLongitude = SurveyConstants.kNullValue;
        m_bGeodetic = false;

        // 0 is the same value as SurveyPointType.kUnclassified.
        m_iPointType = 0;
        m_comments = new ArrayList();
        m_UDPs = new Hashtable();
    }

    public void addComment( string sComment )
    {
        m_comments.Add( sComment );
    }

    /// <summary>
    /// Copies into a new array, so editing the returned array leaves the stored comments unchanged.
    /// An empty list yields a zero-length array.
    /// </summary>
    public string[] getComments()
    {
        string[] comments = new string[ m_comments.Count ];
        m_comments.CopyTo( comments );
        return comments;
    }

    /// <summary>
    /// Each read builds a fresh array through getComments.
    /// </summary>
    public string[] pComments
    {
        get
        {
            return getComments();
        }
    }

    public UInt32 getPointType()
    {
        return m_iPointType;
    }

    public void setPointType( UInt32 iPointType )
    {
        m_iPointType = iPointType;
    }

    public UInt32 getPointNumber()
    {
        return m_iPointNumber;
    }

    public string getName()
    {
        return m_sName;
    }

    public double getEasting()
    {
        return m_dEasting;
    }

    public double getNorthing()
    {
        return m_dNorthing;
    }

    public double getElevation()
    {
        return m_dElevation;
    }

    public double getEastingStandardError()
    {
        return m_dEastingStandardError;
    }

    public double getNorthingStandardError()
    {
        return m_dNorthingStandardError;
    }

    public double getElevationStandardError()
    {
        return m_dElevationStandardError;
    }

    public string getDescription()
    {
        return m_sDescription;
    }

    public double getLatitude()
    {
        return m_dLatitude;
    }

    public double getLongitude()
    {
        return m_dLongitude;
    }

    public void setPointNumber( UInt32 iPointNumber )
    {
        m_iPointNumber = iPointNumber;
    }

    public void setName( string sName )
    {
        m_sName = sName;
    }

    public void setEasting( double dEasting )
    {
        m_dEasting = dEasting;
    }

    public void setNorthing( double dNorthing )
    {
        m_dNorthing = dNorthing;
    }

    public void setElevation( double dElevation )
    {
        m_dElevation = dElevation;
    }

    public void setEastingStandardError( double dEastingStandardError )
    {
        m_dEastingStandardError = dEastingStandardError;
    }

    public void setNorthingStandardError( double dNorthingStandardError )
    {
        m_dNorthingStandardError = dNorthingStandardError;
    }

    public void setElevationStandardError( double dElevationStandardError )
    {
        m_dElevationStandardError = dElevationStandardError;
    }

    public void setDescription( string sDescription )
    {
        m_sDescription = sDescription;
    }

    public void setLatitude( double dLatitude )
    {
        m_dLatitude = dLatitude;
    }

    public void setIsGeodetic( bool bGeodetic )
    {
        m_bGeodetic = bGeodetic;
    }

    public bool getIsGeodetic()
    {
        return m_bGeodetic;
    }

    public void setLongitude( double dLongitude )
    {
        m_dLongitude = dLongitude;
    }

    public UInt32 pPointNumber
    {
        get
        {
            return getPointNumber();
        }
        set {
            setPointNumber( value );
        }
    }

    public string pName
    {
        get
        {
            return getName();
        }
        set {
            setName( value );
        }
    }

    public double pEasting
    {
        get
        {
            return getEasting();
        }
        set {
            setEasting( value );
        }
    }

    public double pNorthing
    {
        get
        {
            return getNorthing();
        }
        set
        {
            setNorthing( value );
        }
    }

    public double pElevation
    {
        get
        {
            return getElevation();
        }
        set
        {
            setElevation( value );
        }
    }

    public double pEastingStandardError
    {
        get
        {
            return getEastingStandardError();
        }
        set {
            setEastingStandardError( value );
        }
    }

    public double pNorthingStandardError
    {
        get
        {
            return getNorthingStandardError();
        }
        set {
            setNorthingStandardError( value );
        }
    }

    public double pElevationStandardError
    {
        get
        {
            return getElevationStandardError();
        }
        set {
            setElevationStandardError( value );
        }
    }

    public string pDescription
    {
        get
        {
            return getDescription();
        }
        set {
            setDescription( value );
        }
    }

    public double pLatitude
    {
        get
        {
            return getLatitude();
        }
        set
        {
            setLatitude( value );
        }
    }

    public double pLongitude
    {
        get
        {
            return getLongitude();
        }
        set {
            setLongitude( value );
        }
    }

    public bool pIsGeodetic
    {
        get
        {
            return getIsGeodetic();
        }
        set {
            setIsGeodetic( value );
        }
    }

    public UInt32 pPointType
    {
        get
        {
            return getPointType();
        }
        set {
            setPointType( value );
        }
    }

    /// <summary>
    /// Returns the live table rather than a copy, so entries added through it are visible to
    /// getUDP. The setter swaps in a different table object.
    /// </summary>
    public Hashtable pUDPs
    {
        get
        {
            return m_UDPs;
        }
        set {
            m_UDPs = value;
        }
    }

    /// <summary>
    /// Assigning through the indexer overwrites an earlier property with the same name instead of
    /// throwing. Type is left empty.
    /// </summary>
    public void setUDP( string sName,
                        string sValue,
                        string sDescription )
    {
        xUserDefinedProperty udp = new xUserDefinedProperty();
        udp.Name = sName;
        udp.Value = sValue;
        udp.Type = "";
        udp.Description = sDescription;

        m_UDPs[ sName ] = udp;
    }

    /// <summary>
    /// Behaves like the three-argument overload with an empty description.
    /// </summary>
    public void setUDP( string sName,
                        string sValue )
    {
        xUserDefinedProperty udp = new xUserDefinedProperty();
        udp.Name = sName;
        udp.Value = sValue;
        udp.Type = "";
        udp.Description = "";

        m_UDPs[ sName ] = udp;
    }

    /// <summary>
    /// The only overload that fills Type; parameter order is name, type, value, description.
    /// </summary>
    public void setUDP( string sName,
                        string sType,
                        string sValue,
                        string sDescription )
    {
        xUserDefinedProperty udp = new xUserDefinedProperty();
        udp.Name = sName;
        udp.Type = sType;
        udp.Value = sValue;
        udp.Description = sDescription;

        m_UDPs[ sName ] = udp;
    }

    /// <summary>
    /// A missing key returns a fresh xUserDefinedProperty with default values rather than null.
    /// Callers therefore get an object back whether or not the name was stored.
    /// </summary>
    public xUserDefinedProperty getUDP( string sKey )
    {
        xUserDefinedProperty udp = new xUserDefinedProperty();

        if ( m_UDPs.ContainsKey( sKey ) )
        {
            udp = (xUserDefinedProperty) m_UDPs[ sKey ];
        }

        return udp;
    }

    // member variables
    UInt32 m_iPointNumber;
    string m_sName;
    double m_dEasting;
    double m_dNorthing;
    double m_dElevation;

    double m_dNorthingStandardError;
    double m_dEastingStandardError;
    double m_dElevationStandardError;
    string m_sDescription;
    double m_dLatitude;
    double m_dLongitude;
    bool m_bGeodetic; //we don't want to carry around geodetic coords if we don't

    /// <summary>
    /// Also exposed through pUDPs. setUDP stores each entry under its own Name, so the key and the
    /// value's Name match for entries added that way.
    /// </summary>
    public Hashtable m_UDPs; //name/xUserDefinedProperty pairs
    
    //need to
    //just to this class
    UInt32 m_iPointType;
    /// <summary>
    /// addComment is the only writer and adds strings only, which lets getComments copy the list
    /// into a string array.
    /// </summary>
    ArrayList m_comments;
} // end SurveyPoint class

/// <summary>
/// Summary description for SurveyPointType
/// </summary>

public class SurveyPointType
{
    public const UInt32 kUnclassified      = 0;
    public const UInt32 kControlPoint      = 1;
    public const UInt32 kNonControlPoint   = 2;
    public const UInt32 kSetup             = 3;
    public const UInt32 kSideShot          = 4;
} //end SurveyPointType

public class TargetType
{
    public const UInt32 kPrism = 0;
    public const UInt32 kStadia = 1;
    public const UInt32 kNone = 2;
}

/// <summary>
/// kNone is 3 here but 2 in TargetType, so codes from the two classes are not interchangeable.
/// </summary>
public class VerticalType
{
    public const UInt32 kZenithAngle = 0;
    public const UInt32 kVerticalAngle = 1;
    public const UInt32 kVerticalDistance = 2;
    public const UInt32 kNone = 3;
}
