using System.Resources;
using RallaZo.Properties;

/// <summary>
///     Provides access to the Resource Manager
/// </summary>
// ReSharper disable once CheckNamespace
public class UiResourceManager
{
    /// <summary>
    ///     Provides access to the auto-generated Resource Manager.
    /// </summary>
    public static ResourceManager ResourceManager =>
        Resources.ResourceManager;
}
