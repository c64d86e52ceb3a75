// Contained in Serializer.cs is the static class Serializer that will serialize
// a LandXML object to an XML file.
//
namespace SymeZo.Utilities
{
    using System;
    using System.IO;                            // System.IO is required to create or set the mod of
                                                // the file.
    using System.Xml.Serialization;             // The XmlSerializer is defined in System.Xml.Serialization
                                                // so this namespace must be accessable.
    using SymeZo.LandXML;                     // The standard target XML representation of the LandXML schema
                                                // is conatined in the SymeZo.LandXML namespace.

    /// <summary>
    /// Contains a method to serialize a LandXML object to a file based
    /// on the whole XML schema parsed by XSD.EXE
    /// </summary>
    public static class Serializer
    {
        #region Serializer methods
        // Call the Serialize method with the LandXML object instance to serialze.
        // Use VersionInfo type to obtaint the string that identifies the version of the landxml
        // this file is an instance of. The namespace is contained in the xmlns: LandXML tag.
        public static void Serialize(string filename, global::SymeZo.LandXML.LandXML LxmlObj, LandXmlVersionInfo.VersionIdEnum VersionId)
        {
            if (LxmlObj != null)
            {
                FileStream fs = null;
                try
                {
                    fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                    XmlSerializer xs = new XmlSerializer(typeof(global::SymeZo.LandXML.LandXML), LandXmlVersionInfo.GetNamespaceString(VersionId));
                    xs.Serialize(fs, LxmlObj);

                }
                catch (Exception e)
                {
                    // Any exception is rethrown to the caller.
                    throw e;
                }
                finally
                {
                    if (fs != null)
                    {
                        fs.Close();
                        fs.Dispose();

                        fs = null;
                    }
                }
            }
        }

        #endregion
    }
}
