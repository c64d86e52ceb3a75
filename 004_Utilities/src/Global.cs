using System.Collections.Generic;

/// <summary>
/// Global Variables for the application
/// </summary>
internal class Global
{
    internal static Dictionary<string, int> dlabelcodes;
    internal static Dictionary<string, int> dlayercodes;
}
