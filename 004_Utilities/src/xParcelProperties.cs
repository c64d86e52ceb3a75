/*
 * Holds a parcel's descriptive fields; Area and Perimeter are stored as strings, not numbers.
 */
using System.ComponentModel;

public struct xParcelProperties
{
    public string Name;
    public string Number;
    public string Description;
    public string Area;
    public string Perimeter;
    public string Style;
    public string AreaLabelStyle;
    public string Site;
}
