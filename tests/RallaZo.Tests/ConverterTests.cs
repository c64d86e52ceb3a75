/*
 * Runs TxtFileConverter and MtsFileConverter end to end on small survey texts, then loads the
 * LandXML they write and checks the points, feature properties, figures and the conversion log.
 * Convert writes a text to survey.<ext> in the test's own temp folder and converts it to
 * survey<nameOption>.xml, always with group 1 "SV". Points and Prop then query the output within
 * the LandXML 1.2 namespace. The log is read from survey.log beside the source. xUnit builds a new
 * instance per test, so each test gets a fresh folder, and Dispose deletes it with everything in
 * it.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using RallaZo.Mts;
using RallaZo.Txt;
using Xunit;

namespace RallaZo.Tests
{
    /// <summary>The palette's Convert: survey text and MTS files to LandXML 1.2, with the conversion log.</summary>
    public class ConverterTests : IDisposable
    {
        /// <summary>
        /// LandXML elements live in this namespace, so every query prefixes names with Lx; an
        /// unqualified name would match nothing.
        /// </summary>
        static readonly XNamespace Lx = "http://www.landxml.org/schema/LandXML-1.2";
        readonly string _dir = Path.Combine(Path.GetTempPath(), "rallazo-" + Guid.NewGuid().ToString("N"));

        public ConverterTests() { Directory.CreateDirectory(_dir); }
        public void Dispose() { Directory.Delete(_dir, true); }

        const string Txt =
            "# survey of the test road\n" +
            "PointName,Northing,Easting,Elevation,Description,Point Comment\n" +
            "1,1000.5,2000.25,10,EP1,first edge\n" +
            "2,1010,2005,10.5,EP1,\n" +
            "3,1020,2010,11,EP1,\n" +
            "4,1030,2000,12,RP,control\n" +
            "5,abc,2000,12,TR,bad northing\n" +
            "PointName,Easting,Northing,Elevation,Description,Material\n" +
            "6,3000,4000,13,TR,oak\n";

        const string Mts =
            "1,101,EP,1000,2000,10,G,edge,c1,EP1,S,Z1,fig comment,chain desc,100\n" +
            "2,102,EP,1010,2005,10.5,G,edge,,EP1,S,Z1\n" +
            "3,103,TR,1020,2010,11,F,tree,,,C,Z1\n" +
            "4,104,TR\n";

        /// <summary>
        /// The output name carries the name option, so two conversions in one test with different
        /// options write different files.
        /// </summary>
        string Convert(FileConverterBase converter, string text, string ext, int nameOption, string group2 = "G2")
        {
            string src = Path.Combine(_dir, "survey." + ext), dest = Path.Combine(_dir, "survey" + nameOption + ".xml");
            File.WriteAllText(src, text);
            converter.ConvertFile(src, dest, "SV", group2, nameOption, null);
            return dest;
        }

        static XElement[] Points(XDocument doc) { return doc.Descendants(Lx + "CgPoint").ToArray(); }

        /// <summary>
        /// SingleOrDefault gives null when the feature or label is missing and throws if the label
        /// occurs twice under that feature.
        /// </summary>
        static string Prop(XDocument doc, string feature, string label)
        {
            return doc.Descendants(Lx + "CgPoints").Elements(Lx + "Feature").Where(f => (string)f.Attribute("name") == feature)
                .Elements(Lx + "Property").Where(p => (string)p.Attribute("label") == label).Select(p => (string)p.Attribute("value")).SingleOrDefault();
        }

        [Fact]
        public void Txt_ConvertFile_WritesPointsFiguresAndLog()
        {
            var converter = new TxtFileConverter();
            var doc = XDocument.Load(Convert(converter, Txt, "txt", 0));

            var points = Points(doc);
            // With option 0 a numeric name takes the code in front of it, for example 4 with RP
            // becomes RP4. Point 5 is missing because its row failed.
            Assert.Equal(new[] { "EP1", "EP2", "EP3", "RP4", "TR6" }, points.Select(p => (string)p.Attribute("name")));
            Assert.Equal("1000.5 2000.25 10", points[0].Value);
            Assert.Equal("4000 3000 13", points[4].Value);        // second header: Easting before Northing
            Assert.Equal("oak", Prop(doc, "TR6", "Material"));    // unknown column: a new Feature property
            Assert.Equal("EP", (string)points[0].Attribute("code"));
            Assert.Equal("EP1", (string)points[0].Attribute("featureRef"));
            Assert.Equal("first edge", Prop(doc, "EP1", "Comment"));
            Assert.Equal("SV", Prop(doc, "EP1", "Group 1"));
            Assert.Equal("yes", Prop(doc, "EP1", "On Figure"));

            var figure = doc.Descendants(Lx + "PlanFeature").Single();
            Assert.Equal("EP1", (string)figure.Attribute("name"));
            var chain = figure.Descendants(Lx + "Chain").Single();
            Assert.Equal("EP1 EP2 EP3", chain.Value);
            Assert.Equal("EP", (string)chain.Attribute("code"));

            string log = File.ReadAllText(Path.Combine(_dir, "survey.log"));
            Assert.Contains("Line     7: Subroutine ProcessDataElementImplement Error:", log);     // bad number: logged, point dropped
            // Six data rows less the one with the bad northing give 5.
            Assert.Contains("Points:   5", log);
            Assert.Contains("Conversion completed (with Errors", log);
        }

        [Fact]
        public void Txt_ReferencePointIsRejected()
        {
            // Option 4 leaves numeric names bare, so the reference point and its feature are both
            // named "4".
            var doc = XDocument.Load(Convert(new TxtFileConverter(), Txt, "txt", 4));
            var rp = Points(doc).Single(p => (string)p.Attribute("code") == "RP");
            Assert.Equal("rejectedpoint", (string)rp.Attribute("DTMAttribute"));
            Assert.Equal("no", Prop(doc, "4", "On Figure"));
            // The rejected point must not appear among the chain's point names.
            Assert.DoesNotContain("4", doc.Descendants(Lx + "Chain").Single().Value.Split(' '));
        }

        [Fact]
        public void Txt_DuplicateName_KeepsThePointOfTheFirstLine()
        {
            const string text = "PointName,Northing,Easting,Elevation,Description\n1,1000,2000,10,TR\n1,1500,2500,15,TR\n2,1010,2005,11,TR\n";
            // Name 1 occurs twice; every run must keep the first row's coordinates and drop the
            // second.
            for (int run = 0; run < 20; run++)     // the points come from worker threads in any order
            {
                var points = Points(XDocument.Load(Convert(new TxtFileConverter(), text, "txt", 4)));
                Assert.Equal(new[] { "1", "2" }, points.Select(p => (string)p.Attribute("name")));
                Assert.Equal("1000 2000 10", points[0].Value);
            }
        }

        [Fact]
        public void Txt_SameConverterTwice_WritesOnlyTheSecondFilesFigures()
        {
            var converter = new TxtFileConverter();
            Convert(converter, Txt, "txt", 0);
            // The same converter instance runs a second time; only TR1 may appear, so no figure
            // may carry over from the first file.
            var doc = XDocument.Load(Convert(converter, "PointName,Northing,Easting,Elevation,Description\n1,500,600,1,TR1\n2,510,605,2,TR1\n", "txt", 0));
            Assert.Equal("TR1", (string)doc.Descendants(Lx + "PlanFeature").Single().Attribute("name"));
            Assert.Contains("Figures:  1", File.ReadAllText(Path.Combine(_dir, "survey.log")));
        }

        [Fact]
        public void Txt_CommaDecimalLocale_ReadsPeriodDecimals()
        {
            // Both the default culture for new threads and this thread's culture are saved, since
            // the conversion may parse on other threads; finally restores both even when the
            // assert fails.
            CultureInfo defaultCulture = CultureInfo.DefaultThreadCurrentCulture, culture = Thread.CurrentThread.CurrentCulture;
            // de-DE uses a comma as the decimal separator, so "1000.5" must still be read as a
            // period decimal.
            CultureInfo.DefaultThreadCurrentCulture = Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                Assert.Equal("1000.5 2000.25 10", Points(XDocument.Load(Convert(new TxtFileConverter(), Txt, "txt", 0)))[0].Value);
            }
            finally
            {
                CultureInfo.DefaultThreadCurrentCulture = defaultCulture;
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Theory]
        [InlineData(0, "EP1")]
        [InlineData(1, "SVEP1")]
        [InlineData(2, "SV EP1")]
        [InlineData(3, "SV-EP1")]
        [InlineData(4, "1")]
        public void Txt_NameOption_PrefixesNumericNames(int option, string firstName)
        {
            var doc = XDocument.Load(Convert(new TxtFileConverter(), Txt, "txt", option));
            Assert.Equal(firstName, (string)Points(doc)[0].Attribute("name"));
            // The chain must start with the same renamed point, so figures refer to the points
            // under their final names.
            Assert.StartsWith(firstName, doc.Descendants(Lx + "Chain").Single().Value);
        }

        [Fact]
        public void Mts_ConvertFile_ReadsFieldsAndFigureData_DropsShortLine()
        {
            // With "<ZONE>" as group 2, the Group 2 property takes the Z1 field of the line
            // instead.
            var doc = XDocument.Load(Convert(new MtsFileConverter(), Mts, "mts", 0, "<ZONE>"));

            var points = Points(doc);
            Assert.Equal(new[] { "EP101", "EP102", "TR103" }, points.Select(p => (string)p.Attribute("name")));
            Assert.Equal("1000 2000 10", points[0].Value);
            Assert.Equal("General", (string)points[0].Attribute("DTMAttribute"));
            Assert.Equal("stringPt", (string)points[0].Attribute("pointGeometry"));
            Assert.Equal("Fall_Line_Pt", (string)points[2].Attribute("DTMAttribute"));
            Assert.Equal("crvElem", (string)points[2].Attribute("pointGeometry"));
            Assert.Equal("edge", Prop(doc, "EP101", "Description"));
            Assert.Equal("c1", Prop(doc, "EP101", "Comment"));
            Assert.Equal("Z1", Prop(doc, "EP101", "Group 2"));

            var figure = doc.Descendants(Lx + "PlanFeature").Single();
            Assert.Equal("EP1", (string)figure.Attribute("name"));
            Assert.Equal("fig comment", (string)figure.Attribute("desc"));
            var chain = figure.Descendants(Lx + "Chain").Single();
            // Point 103 names no figure, so only the first two points form the EP1 chain.
            Assert.Equal("EP101 EP102", chain.Value);
            Assert.Equal("chain desc", (string)chain.Attribute("desc"));
            Assert.Equal("100", (string)chain.Attribute("station"));
            Assert.Equal("EP", (string)chain.Attribute("code"));

            string log = File.ReadAllText(Path.Combine(_dir, "survey.log"));
            Assert.Contains("Line     4: Subroutine ProcessDataElement Error:", log);     // short line: logged, point dropped
        }
    }
}
