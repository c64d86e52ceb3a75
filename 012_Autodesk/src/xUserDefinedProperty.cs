using System;
using System.ComponentModel;

/// <summary>
/// This struct represents a udp
/// </summary>
public struct xUserDefinedProperty
{
    public string Classification;
    public string Name;
    public string Description;
    public string Value;
    public string Type;
};
