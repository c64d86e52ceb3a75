/*
 * Builds a small LandXML tree in memory with two survey points, a feature record for each point
 * and one figure. It writes the tree to a temporary file through Serializer.Serialize for version
 * 1.2, then reads it back with a plain XmlSerializer. The test checks that the units, coordinate
 * system, points, feature link and figure chain all come back unchanged.
 */
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using SymeZo.LandXML;
using SymeZo.Utilities;
using Xunit;

namespace SymeZo.Tests
{
    public class SerializerTests
    {
        [Fact]
        public void Serialize_TwoPointsAndOneFigure_ReadsBack()
        {
            var points = new CgPoints { name = "Survey" };
            // Each tuple holds a name, northing, easting and elevation. Both the point and its
            // feature go into the same CgPoints, so its Items mix CgPoint and Feature objects, and
            // the checks below separate them with OfType.
            foreach (var (name, n, e, z) in new[] { ("EP1", 100.5, 200.25, 10.0), ("EP2", 110.0, 205.0, 10.5) })
            {
                var p = new CgPoint { name = name, code = "EP", desc = "edge", Northing = n, Easting = e, Z = z, pointGeometry = pointGeometryType.point };
                var f = new Feature { name = name, code = "Extended Data", Property = new[] { new Property { label = "Description", value = "edge" } } };
                p.AddFeatureTag(f);
                points.AddPointOrFeature(p);
                points.AddPointOrFeature(f);
            }
            var figure = new PlanFeature { name = "EP", Feature = new Feature { name = "EP" }, CoordGeom = new CoordGeom { Items = new LandXmlElementBase[] { new Chain { code = "EP", Text = "EP1 EP2" } } } };
            var figures = new PlanFeatures { name = "Survey" };
            figures.AddPlanFeature(figure);
            var metric = new Metric { linearUnit = metLinear.meter, areaUnit = metArea.squareMeter };
            var root = new LandXML.LandXML { version = "1.2", date = "2026-01-02", time = "03:04:05", Items = new LandXmlElementBase[] { new Application { name = "test" }, new Units { Item = metric }, new CoordinateSystem { name = "grid", rotationAngle = 1.5 }, points, figures } };

            string file = Path.GetTempFileName();
            Serializer.Serialize(file, root, LandXmlVersionInfo.VersionIdEnum.OnePointTwo);

            // The reader must use the same default namespace that the writer emitted, or it would
            // not recognise the root element.
            string ns = LandXmlVersionInfo.GetNamespaceString(LandXmlVersionInfo.VersionIdEnum.OnePointTwo);
            Assert.Contains("xmlns=\"http://www.landxml.org/schema/LandXML-1.2\"", File.ReadAllText(file));
            LandXML.LandXML read;
            using (var fs = File.OpenRead(file))
                read = (LandXML.LandXML)new XmlSerializer(typeof(LandXML.LandXML), ns).Deserialize(fs);
            File.Delete(file);

            Assert.Equal("1.2", read.version);
            Assert.Equal(metLinear.meter, ((Metric)read.Items.OfType<Units>().Single().Item).linearUnit);
            Assert.Equal(1.5, read.Items.OfType<CoordinateSystem>().Single().rotationAngle);
            var readPoints = read.Items.OfType<CgPoints>().Single().Items;
            var cgp = readPoints.OfType<CgPoint>().ToArray();
            Assert.Equal(new[] { "EP1", "EP2" }, cgp.Select(p => p.name));
            // cgp[1] is EP2, so the expected values are the second tuple in the same order.
            Assert.Equal(new[] { 110.0, 205.0, 10.5 }, new[] { cgp[1].Northing, cgp[1].Easting, cgp[1].Z });
            Assert.Equal("EP1", cgp[0].featureRef);
            Assert.Equal("edge", readPoints.OfType<Feature>().First().Property.Single().value);
            var readFigure = read.Items.OfType<PlanFeatures>().Single().PlanFeature.Single();
            Assert.Equal("EP", readFigure.name);
            Assert.Equal("EP1 EP2", ((Chain)readFigure.CoordGeom.Items.Single()).Text);
        }
    }
}
