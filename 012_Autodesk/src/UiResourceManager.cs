/// <summary>
/// Gives access to the resources of this assembly.
/// </summary>
public class UiResourceManager
{
    /// <summary>
    /// Returns the resource manager of this assembly.
    /// </summary>
    public static global::System.Resources.ResourceManager ResourceManager
    {
        get
        {
            return RallaZo.Properties.Resources.ResourceManager;
        }
    }
};
