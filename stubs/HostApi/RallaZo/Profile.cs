// Stand-in for the host's API: the user profile, kept in the registry as AutoCAD keeps it
// (HKCU\<product root>\Profiles, whose default value names the current profile).
using System;
using Microsoft.Win32;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial interface IConfigurationSection : IDisposable
    {
        bool ContainsSubsection(string name);
        IConfigurationSection OpenSubsection(string name);
        object ReadProperty(string name, object defaultValue);
    }

    /// <summary>Opens the current profile's registry key as a configuration section.</summary>
    public partial class UserConfigurationManager
    {
        public const string DefaultProfileName = "<<Unnamed Profile>>";

        /// <summary>The registry key of the profiles (under HKEY_CURRENT_USER).</summary>
        public static string ProfilesKeyPath
        {
            get { return Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey + @"\Profiles"; }
        }

        /// <summary>Makes sure the profiles key names a current profile and that profile has its Preferences key.</summary>
        public static string EnsureCurrentProfile()
        {
            using (RegistryKey profiles = Registry.CurrentUser.CreateSubKey(ProfilesKeyPath))
            {
                string current = profiles.GetValue(string.Empty) as string;
                if (string.IsNullOrEmpty(current))
                {
                    current = DefaultProfileName;
                    profiles.SetValue(string.Empty, current);
                }
                using (profiles.CreateSubKey(current + @"\General")) { }
                using (profiles.CreateSubKey(current + @"\Preferences")) { }
                return current;
            }
        }

        public IConfigurationSection OpenCurrentProfile()
        {
            return new RegistryConfigurationSection(Registry.CurrentUser.CreateSubKey(ProfilesKeyPath + @"\" + EnsureCurrentProfile()));
        }
    }

    internal sealed class RegistryConfigurationSection : IConfigurationSection
    {
        private readonly RegistryKey _key;
        internal RegistryConfigurationSection(RegistryKey key) { _key = key; }
        public bool ContainsSubsection(string name) { using (RegistryKey k = _key.OpenSubKey(name)) return k != null; }
        public IConfigurationSection OpenSubsection(string name) { return new RegistryConfigurationSection(_key.OpenSubKey(name, true)); }
        public object ReadProperty(string name, object defaultValue) { return _key.GetValue(name, defaultValue); }
        public void Dispose() { _key.Close(); }
    }

    public static partial class Application
    {
        private static readonly UserConfigurationManager _userConfigurationManager = new UserConfigurationManager();
        public static UserConfigurationManager UserConfigurationManager { get { return _userConfigurationManager; } }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static Autodesk.AutoCAD.ApplicationServices.UserConfigurationManager UserConfigurationManager
        {
            get { return Autodesk.AutoCAD.ApplicationServices.Application.UserConfigurationManager; }
        }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class HostApplicationServices
    {
        // The host's services start with the current user profile in place in the registry.
        static HostApplicationServices()
        {
            Autodesk.AutoCAD.ApplicationServices.UserConfigurationManager.EnsureCurrentProfile();
        }
    }
}
