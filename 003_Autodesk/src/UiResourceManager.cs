/// <summary>
/// Exposes the project's resource manager through a static property; the constructor does nothing.
/// </summary>
public class UiResourceManager
{
	public UiResourceManager()
	{
	}
	public static System.Resources.ResourceManager ResourceManager => RallaZo.Properties.Resources.ResourceManager;
}
