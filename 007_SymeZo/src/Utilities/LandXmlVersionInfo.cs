/*
 * Maps a chosen LandXML schema version to the root namespace URI that the serializer passes to
 * XmlSerializer as the document's default namespace.
 */
namespace SymeZo.Utilities {
    public static class LandXmlVersionInfo
    {
        // The public enumerated types should be used to select the landxml version to be used.
        //
        #region Private namespace constants
        const string _LandXML1_0RootNamespace = @"http://www.landxml.org/schema/LandXML-1.0";
        const string _LandXML1_1RootNamespace = @"http://www.landxml.org/schema/LandXML-1.1";
        const string _LandXML1_2RootNamespace = @"http://www.landxml.org/schema/LandXML-1.2";
        #endregion

        public enum VersionIdEnum { OnePointZero, OnePointOne, OnePointTwo, v1_2_aec };
        public static string GetNamespaceString(VersionIdEnum VersionId)
        {
            // A value matched by no case below, such as an integer cast outside the enum's range,
            // reaches the default branch and leaves this initial value unchanged.
            string VersionStr = string.Empty;
            switch (VersionId)
            {
                case VersionIdEnum.OnePointZero:
                    VersionStr = _LandXML1_0RootNamespace;
                    break;
                case VersionIdEnum.OnePointOne:
                    VersionStr = _LandXML1_1RootNamespace;
                    break;
                case VersionIdEnum.OnePointTwo:
                // The case stacks under OnePointTwo, so v1_2_aec also gets the 1.2 namespace.
                case VersionIdEnum.v1_2_aec:
                    VersionStr = _LandXML1_2RootNamespace;
                    break;
                default:
                    break;
            }
            return VersionStr;
        }

    }
}
