// Builds a LandXML with two CgPoints and one PlanFeature, writes it with SymeZo.Utilities.Serializer
// to the file given on the command line, reads it back with XmlSerializer and prints what it holds.
using System;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using SymeZo.LandXML;
using SymeZo.Utilities;

namespace SymeZoExample
{
    static class Program
    {
        static int Main(string[] args)
        {
            // Exactly one argument, the output path, is accepted; any other count prints the usage
            // line and returns exit code 1 before anything is built or written.
            if (args.Length != 1)
            {
                Console.WriteLine("usage: SymeZoExample.exe <output.xml>");
                return 1;
            }

            var points = new CgPoints { name = "Example" };
            // Northing, Easting and Z are not attributes; they are written together as the element
            // text, here "5000 1000 12.5". Each AddPointOrFeature call appends, so Items ends up
            // as EP1 then EP2.
            points.AddPointOrFeature(new CgPoint { name = "EP1", code = "EP", desc = "edge of pavement", Northing = 5000.0, Easting = 1000.0, Z = 12.5 });
            points.AddPointOrFeature(new CgPoint { name = "EP2", code = "EP", desc = "edge of pavement", Northing = 5010.0, Easting = 1002.5, Z = 12.7 });

            var figures = new PlanFeatures { name = "Example" };
            // The Chain text names the two points above, separated by a space, which makes them
            // one figure; the Feature holds the figure's extended data as label/value Property
            // entries.
            figures.AddPlanFeature(new PlanFeature
            {
                name = "EP",
                CoordGeom = new CoordGeom { Items = new LandXmlElementBase[] { new Chain { code = "EP", Text = "EP1 EP2" } } },
                Feature = new Feature { name = "EP", code = "Extended Data", Property = new[] { new Property { label = "Group 1", value = "Example" } } },
            });

            // The order of Items is the order in which the child elements are written. date and
            // time are plain strings, formatted here from the local clock.
            var landXml = new LandXML
            {
                version = "1.2", date = DateTime.Now.ToString("yyyy-MM-dd"), time = DateTime.Now.ToString("HH:mm:ss"),
                Items = new LandXmlElementBase[]
                {
                    new Application { name = "SymeZoExample", timeStamp = DateTime.Now },
                    new Units { Item = new Metric { linearUnit = metLinear.meter, areaUnit = metArea.squareMeter, volumeUnit = metVolume.cubicMeter } },
                    points,
                    figures,
                },
            };

            // The version given here must be the one whose namespace the reader below is built
            // with.
            Serializer.Serialize(args[0], landXml, LandXmlVersionInfo.VersionIdEnum.OnePointTwo);
            Console.WriteLine("written: " + args[0]);

            // XmlSerializer accepts only a root element in the namespace it was built with, so a
            // file written under another version would throw when read here.
            var reader = new XmlSerializer(typeof(LandXML), LandXmlVersionInfo.GetNamespaceString(LandXmlVersionInfo.VersionIdEnum.OnePointTwo));
            LandXML read;
            using (var fs = File.OpenRead(args[0]))
                read = (LandXML)reader.Deserialize(fs);

            // OfType keeps only direct CgPoint children and skips nested CgPoints and Feature
            // entries; for the file written above this prints 2 points and 1 figures.
            var readPoints = read.Items.OfType<CgPoints>().SelectMany(c => c.Items.OfType<CgPoint>()).ToList();
            var readFigures = read.Items.OfType<PlanFeatures>().SelectMany(p => p.PlanFeature).ToList();
            Console.WriteLine("read back: {0} points, {1} figures", readPoints.Count, readFigures.Count);
            // The printed coordinates were rebuilt by the setter of PointType.Text from the
            // element text.
            foreach (var p in readPoints)
                Console.WriteLine("  point {0} ({1}): N={2} E={3} Z={4}", p.name, p.code, p.Northing, p.Easting, p.Z);
            // The chains of a figure are joined with " | "; the example's single chain prints as
            // "figure EP: EP1 EP2".
            foreach (var f in readFigures)
                Console.WriteLine("  figure {0}: {1}", f.name, string.Join(" | ", f.CoordGeom.Items.OfType<Chain>().Select(c => c.Text)));
            return 0;
        }
    }
}
