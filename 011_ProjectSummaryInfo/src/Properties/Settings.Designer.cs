// The translator's user settings (Options tab); defaults as in Settings.settings.
namespace RallaZo.Properties
{
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute(" ")]
        public string AppendedDescriptionDelimiter
        {
            get { return ((string)(this["AppendedDescriptionDelimiter"])); }
            set { this["AppendedDescriptionDelimiter"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool UseLog
        {
            get { return ((bool)(this["UseLog"])); }
            set { this["UseLog"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool UseSingleChainForFigureGeometry
        {
            get { return ((bool)(this["UseSingleChainForFigureGeometry"])); }
            set { this["UseSingleChainForFigureGeometry"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ExtractMtsFigureFeatureFromName
        {
            get { return ((bool)(this["ExtractMtsFigureFeatureFromName"])); }
            set { this["ExtractMtsFigureFeatureFromName"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ImportUnknownTxtFieldByAppendingToAttributes
        {
            get { return ((bool)(this["ImportUnknownTxtFieldByAppendingToAttributes"])); }
            set { this["ImportUnknownTxtFieldByAppendingToAttributes"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ImportUnknownTxtFieldByAppendingToComment
        {
            get { return ((bool)(this["ImportUnknownTxtFieldByAppendingToComment"])); }
            set { this["ImportUnknownTxtFieldByAppendingToComment"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ImportUnknownTxtFieldByAppendingToDesc
        {
            get { return ((bool)(this["ImportUnknownTxtFieldByAppendingToDesc"])); }
            set { this["ImportUnknownTxtFieldByAppendingToDesc"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ImportUnknownTxtFieldByCreatingNewField
        {
            get { return ((bool)(this["ImportUnknownTxtFieldByCreatingNewField"])); }
            set { this["ImportUnknownTxtFieldByCreatingNewField"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("notepad.exe")]
        public string TextEditor
        {
            get { return ((string)(this["TextEditor"])); }
            set { this["TextEditor"] = value; }
        }
    }
}
