/*
 * Reads Civil 3D survey settings from the current user's registry profile and the .f2f_xdef XML
 * file they point to. getPreferences builds the registry path from the product root key, the
 * default profile name and a numbered AeccUiSurvey key found by getSurveyVersion, then fills the
 * two private fields. Every public getter calls it again, so each read reflects the registry at
 * that moment. The pF2f_Code_ properties join both values into a file path and scan that XML for
 * one element each.
 */
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Microsoft.Win32;
using System.Xml;

public class Civil3dSurveyPreferences
{
    //***************************************************************************
    //
    //  Private members
    //
    private string
    m_sF2FDefinitionPath,
    m_sCurrentF2FDefinition;

    //***************************************************************************
    //
    //  Public Methods
    //
    public Civil3dSurveyPreferences()
    {
        m_sF2FDefinitionPath = "";
        m_sCurrentF2FDefinition = "";
    }

    private string getSurveyVersion(string profile)
    {
        int i = 80;
        // Probes keys ending in 80, 81, ... up to 999 and stops at the first whose SdbSettingsPath
        // value exists. GetValue yields the "xx" default for a missing value and null for a
        // missing key, and ?? folds both into "xx". With no match the loop ends at 1000, and that
        // number is returned.
        while ((i < 1000) && (((string)Registry.GetValue(profile + i.ToString().Trim(), "SdbSettingsPath", "xx") ?? "xx") == "xx"))
        {
            i++;
        }
        return i.ToString().Trim();
    }// end getSurveyVersion()

    private void getPreferences()
    {
        string _NOT_FOUND_ = "Not found!";

        string strRegProdKey = HostApplicationServices.Current.UserRegistryProductRootKey;

        string RegistryKeyPath = @"HKEY_CURRENT_USER\" + strRegProdKey + @"\Profiles";

        string strDefVal_PR = ""; // using default value
        // An empty value name reads the key's default (unnamed) value, used here as the profile
        // name; if it is absent, "Not found!" ends up inside the path built below.
        string strDefault_PR = (string)Registry.GetValue(RegistryKeyPath, strDefVal_PR, _NOT_FOUND_);

        // -----------------------------------------
        // get Survey Traverse F2F Definition Path
        // -----------------------------------------
        string rootKeyPathForPreferences = RegistryKeyPath + @"\" + strDefault_PR + @"\Preferences\AeccUiSurvey";

        string strSurveyVersion = getSurveyVersion(rootKeyPathForPreferences);

        // The version number is appended with no separator, e.g. ...\AeccUiSurvey + 80 gives
        // ...\AeccUiSurvey80.
        string strRegKey = rootKeyPathForPreferences + strSurveyVersion;


        string strRegKeyValue = "F2FDefinitionPath";
        m_sF2FDefinitionPath = (string)Registry.GetValue(strRegKey, strRegKeyValue, _NOT_FOUND_);

        string strRegKeyValue2 = "CurrentF2FDefinition";
        m_sCurrentF2FDefinition = (string)Registry.GetValue(strRegKey, strRegKeyValue2, _NOT_FOUND_);


    }

    public string getF2FDefintionPath()
    {
        getPreferences();

        return m_sF2FDefinitionPath;
    }
    public string pF2FDefintionPath
    {
        get { return getF2FDefintionPath(); }
    }

    public string getCurrentF2FDefinition()
    {

        getPreferences();

        return m_sCurrentF2FDefinition;

    }
    public string pCurrentF2FDefinition
    {
        get { return getCurrentF2FDefinition(); }
    }

    public string pCurrentF2FDefinitionFile
    {
        // Plain concatenation: the stored path must already end with a directory separator for the
        // file name to join correctly.
        get { return pF2FDefintionPath + pCurrentF2FDefinition + ".f2f_xdef"; }
    }

    public string pF2f_Code_Begin
    {
        get
        {
            // Each of these properties opens and reads the whole file on every access. If the
            // element appears more than once, the last one's inner XML wins; an empty string is
            // returned when it is absent.
            XmlTextReader xmlReader = new XmlTextReader(pCurrentF2FDefinitionFile);
            // A null resolver keeps the reader from fetching external DTDs or entities named in
            // the file.
            xmlReader.XmlResolver = null;
            string sResult = "";

            while (xmlReader.Read())
            {
                XmlNodeType nType = xmlReader.NodeType;

                if (nType == XmlNodeType.Element)
                {
                    switch (xmlReader.Name)
                    {
                        case "kBegin":
                            sResult = xmlReader.ReadInnerXml();
                            break;
                    }
                }
            }

            return sResult;
        }
    }

    public string pF2f_Code_End
    {
        get
        {
            XmlTextReader xmlReader = new XmlTextReader(pCurrentF2FDefinitionFile);
            xmlReader.XmlResolver = null;
            string sResult = "";

            while (xmlReader.Read())
            {
                XmlNodeType nType = xmlReader.NodeType;

                if (nType == XmlNodeType.Element)
                {
                    switch (xmlReader.Name)
                    {
                        case "kEnd":
                            sResult = xmlReader.ReadInnerXml();
                            break;
                    }
                }
            }

            return sResult;
        }
    }

    public string pF2f_Code_PointOnCurve
    {
        get
        {
            XmlTextReader xmlReader = new XmlTextReader(pCurrentF2FDefinitionFile);
            xmlReader.XmlResolver = null;
            string sResult = "";

            while (xmlReader.Read())
            {
                XmlNodeType nType = xmlReader.NodeType;

                if (nType == XmlNodeType.Element)
                {
                    switch (xmlReader.Name)
                    {
                        case "kPointOnCurve":
                            sResult = xmlReader.ReadInnerXml();
                            break;
                    }
                }
            }

            return sResult;
        }
    }


}
