// The assembly's resources (Resources.resx), read through UiResourceManager.
namespace RallaZo.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("RallaZo.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }
    }
}
