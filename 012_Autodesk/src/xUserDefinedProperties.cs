/// <summary>
/// This structure stores every user defined properties that is being handled in the script
/// </summary>
public struct xUserDefinedProperties
{
    public System.Collections.ArrayList Items;
};
