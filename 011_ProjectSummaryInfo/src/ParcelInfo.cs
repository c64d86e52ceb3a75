public class ParcelInfo
{
    //
    // for UDPs - used by the updated PropertyLink MS Access
    //   Route form (for assigning properties to incoming ROW
    //   and constructing Feature tag identifying specifics
    //   of properties that will comprise the PropertyLink
    //--------------------
    public xUserDefinedProperties UDPs = new xUserDefinedProperties();

    //
    // Note that the updated PropertyLink MS Access Route form
    //   does not seem to use anything in the Properties section,
    //   but these can likely help with LandXml validation
    //---------------------
    public xParcelProperties Properties = new xParcelProperties();

    //
    // UDP default constructor
    //   
    // By default, most UDP (user defined property) properties
    //    are black. Beyond this, they cannot be dynamically
    //    constructed as an object. That is, the UDPs cannot
    //    be appended to dynamically as an object. The Items
    //    property is not available until after the UDP
    //    properties have been added to the list and then
    //    transferred to or assigned to an XmlDocument type.
    //    This is troubling because that suggests we are going
    //    to have to query the XmlDocument type for its information
    //    to add the user defined properties to the XmlDocument's
    //    UDP list.
    //----------------------
    public ParcelInfo()
    {
        // Only allocate the items collection once
        this.UDPs.Items = new System.Collections.ArrayList();

        this.Properties.Area = "";
        this.Properties.AreaLabelStyle = "";
        this.Properties.Description = "";
        this.Properties.Name = "";
        this.Properties.Number = "";
        this.Properties.Perimeter = "";
        this.Properties.Style = "";
        this.Properties.Site = "";
    }


    //
    // UDPs seems to be meaningful for both the Route and Parcel object types
    //-----------------
    public xUserDefinedProperty[] pUDPs
    {
        get { return getUDPs(); }
    }


    //
    // in this version of the UDP module,
    //   set all the Route properties to 
    //   current defaults and white
    //---------------
    public void setUDP(string sName, string sValue, string sDescription)
    {
        xUserDefinedProperty udp;

        // note that classification, type (?), and description
        //  are not currently used in this implementation.
        //  There is a default constructor for ParcelInfo()
        //  as an xUserDefinedProperty object, but this
        //  could lead to problems where the new processing
        //  adds the incorrect number of UDPs. Unknown until tested.
        //----------------
        udp = new xUserDefinedProperty();

        udp.Name = sName;
        udp.Value = sValue;
        udp.Type = "";
        udp.Description = sDescription;

        this.UDPs.Items.Add(udp);
    }

    //
    // in this version of the UDP module,
    //   set all the Route properties to 
    //   current defaults and white
    //---------------
    public void setUDP(string sName, string sValue)
    {
        xUserDefinedProperty udp;
        udp = new xUserDefinedProperty();

        udp.Name = sName;
        udp.Value = sValue;

        udp.Type = "";
        udp.Description = "";

        this.UDPs.Items.Add(udp);
    }

    //
    // in this version of the UDP module,
    //   set all the Route properties to 
    //   current defaults and white. 
    //   This is the conformant definition.
    //---------------
    public void setUDP(string sClassification, string sName, string sType, string sValue, string sDescription)
    {
        xUserDefinedProperty udp;
        udp = new xUserDefinedProperty();

        udp.Classification = sClassification;
        udp.Name = sName;
        udp.Type = sType;
        udp.Value = sValue;
        udp.Description = sDescription;

        this.UDPs.Items.Add(udp);
    }

    public string[] getUDP_Names()
    {
        string[] sUDP;

        sUDP = new string[this.UDPs.Items.Count];

        for (int i = 0; i < this.UDPs.Items.Count; ++i)
        {
            xUserDefinedProperty udp = (xUserDefinedProperty)this.UDPs.Items[i];
            sUDP[i] = udp.Name;
        }

        return sUDP;
    }

    public string[] getUDP_Descriptions()
    {
        string[] sUDP;

        sUDP = new string[this.UDPs.Items.Count];

        for (int i = 0; i < this.UDPs.Items.Count; ++i)
        {
            xUserDefinedProperty udp = (xUserDefinedProperty)this.UDPs.Items[i];
            sUDP[i] = udp.Description;
        }

        return sUDP;
    }

    public xUserDefinedProperty[] getUDPs()
    {
        xUserDefinedProperty[] udps = new xUserDefinedProperty[this.UDPs.Items.Count];

        for (int i = 0; i < this.UDPs.Items.Count; ++i)
        {
            udps[i] = (xUserDefinedProperty)this.UDPs.Items[i];
        }
        return udps;
    }
}
