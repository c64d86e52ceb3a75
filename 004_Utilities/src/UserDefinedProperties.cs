/*
 * Plain data holders for a list of user-defined properties and one property's text fields.
 */
using System.Collections;

public struct xUserDefinedProperties
{
    public ArrayList Items;
}

public struct xUserDefinedProperty
{
    public string Classification;
    public string Name;
    public string Description;
    public string Value;
    public string Type;
}
