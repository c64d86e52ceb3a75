/*
 * Checks two host-side jobs. Main's Initialize and Terminate must delete the temp files listed
 * under the SDT_TempFiles key of the current profile in the registry. ProjectSummary must write
 * its drawings and survey databases to an XML file that can be read back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Microsoft.Win32;
using ProjectSummaryInfo;
using Xunit;

namespace RallaZo.Tests
{
    public class HostJobTests
    {
        [Fact]
        public void InitializeThenTerminate_DeletesTheTempFilesNamedInTheRegistry()
        {
            var app = new RallaZo.Main();
            app.Initialize();

            string profile = UserConfigurationManager.EnsureCurrentProfile();
            // The key sits under the product's user root key and the current profile, as made sure
            // of just above.
            string key = HostApplicationServices.Current.UserRegistryProductRootKey + @"\Profiles\" + profile + @"\Preferences\SurveyDataTranslator\SDT_TempFiles";
            var files = new List<string>();
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(key))
                foreach (string name in new[] { "TEMP_{4FDEBB31-B171-4A94-8FBA-0C2BA5534D37}.xml", "TEMP_{A4B823FA-3B3E-4041-AE5C-CCC12C12B6FF}.xml" })
                {
                    // GetTempFileName creates an empty file, so each file exists before Terminate
                    // runs and its absence afterwards shows it was deleted.
                    string f = Path.GetTempFileName();
                    k.SetValue(name, f);
                    files.Add(f);
                }

            app.Terminate();

            Assert.All(files, f => Assert.False(File.Exists(f)));
        }

        [Fact]
        public void ProjectSummary_WritesDrawingsAndSurveyDatabases()
        {
            string file = Path.GetTempFileName();
            var summary = new ProjectSummary();
            // The Drawing and SurveyDatabase nodes are built on the summary's own xmlDoc.
            XmlDocument doc = summary.xmlDoc;
            summary.File = file;
            summary.Drawings = new List<Drawing> { new Drawing(ref doc) { Name = "road.dwg" } };
            summary.SurveyDatabases = new List<SurveyDatabase> { new SurveyDatabase(ref doc, "Road Survey", "/surveys/road") };
            summary.removeEmptyXmlNodes();
            summary.writeXmlFile();

            var written = new XmlDocument();
            written.Load(file);
            // The file is deleted before the asserts, so a failing assert leaves no file behind.
            File.Delete(file);
            Assert.Equal("road.dwg", written.SelectSingleNode("/ProjectSummary/Drawings/Drawing/@Name").Value);
            // Count on SurveyDatabases must match the single database added.
            Assert.Equal("1", written.SelectSingleNode("/ProjectSummary/SurveyDatabases/@Count").Value);
            Assert.Equal("/surveys/road", written.SelectSingleNode("/ProjectSummary/SurveyDatabases/SurveyDatabase[@Name='Road Survey']/@Path").Value);
        }
    }
}
