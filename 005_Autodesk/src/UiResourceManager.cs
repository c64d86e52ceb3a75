/// <summary>
/// Hands out RallaZo.Properties.Resources' ResourceManager statically; instances hold no state.
/// </summary>
public class UiResourceManager
{
	public UiResourceManager() { }
	public static System.Resources.ResourceManager ResourceManager
	{ get { return RallaZo.Properties.Resources.ResourceManager; } }
}
