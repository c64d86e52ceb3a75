// Stand-in for the host's API: Civil 3D COGO points, feature lines, corridors (baselines, regions, applied assemblies),
// general segment labels, and the style and settings members the utilities plug-in uses, kept as drawing objects.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices.Styles;

namespace Autodesk.Civil.DatabaseServices
{
    public enum SubassemblySideType { Left = 0, Right = 1, None = 2 }

    /// <summary>A COGO point: number, name, location, marker and label rotation (radians).</summary>
    [RxName("AeccDbCogoPoint", "AECC_COGO_POINT")]
    public partial class CogoPoint : Entity
    {
        public uint PointNumber { get; set; }
        public string PointName { get; set; } = "";
        public Point3d Location { get; set; }
        /// <summary>
        /// The coordinate setters change the location with no open-for-write check, whereas the
        /// host throws when an object opened for read is written.
        /// </summary>
        public double Easting { get => Location.X; set => Location = new Point3d(value, Location.Y, Location.Z); }
        public double Northing { get => Location.Y; set => Location = new Point3d(Location.X, value, Location.Z); }
        public double Elevation { get => Location.Z; set => Location = new Point3d(Location.X, Location.Y, value); }
        public string RawDescription { get; set; } = "";
        public double MarkerRotation { get => markerRotation; set { Touch(); markerRotation = value; } }
        public double LabelRotation { get => labelRotation; set { Touch(); labelRotation = value; } }
        internal double markerRotation, labelRotation;
        void Touch() { db?.TransactionManager.TopTransaction?.Touch(this); }
        internal override IEnumerable<Point3d> Outline() => new[] { Location };
    }

    /// <summary>A feature line: a 3D line through its points.</summary>
    [RxName("AeccDbFeatureLine", "AECC_FEATURE_LINE")]
    public partial class FeatureLine : Feature
    {
        internal List<Point3d> points = new List<Point3d>();
        /// <summary>
        /// The point type is ignored and every stored point comes back, whereas the host returns
        /// only the PI or elevation points when one of those types is asked for.
        /// </summary>
        public Point3dCollection GetPoints(Autodesk.Civil.FeatureLinePointType type) => new Point3dCollection(points.ToArray());
        public void AddPoints(Point3dCollection pts) { points.AddRange(pts); }
        internal override IEnumerable<Point3d> Outline() => points;
    }

    public abstract partial class Label : Entity
    {
        /// <summary>Setting the style name gives the label the style of that name among its kind's styles.</summary>
        public new string StyleName
        {
            get => base.StyleName;
            set
            {
                var s = Database.AllObjects.OfType<LabelStyle>().FirstOrDefault(x => x.Kind == StyleKind && string.Equals(x.Name, value, StringComparison.OrdinalIgnoreCase));
                if (s == null) throw new ArgumentException("Style not found: " + value);
                StyleId = s.ObjectId;
            }
        }
        internal virtual string StyleKind => "";
        public ObjectId FeatureId { get; internal set; }
    }

    /// <summary>A label of a segment of a curve (line or feature line) at a ratio along it.</summary>
    [RxName("AeccDbGeneralSegmentLabel", "AECC_GENERAL_SEGMENT_LABEL")]
    public partial class GeneralSegmentLabel : Label
    {
        public double Ratio { get; set; }
        public ObjectId CurveStyleId { get; set; }
        internal override string StyleKind => "GeneralLine";
        public static ObjectId Create(ObjectId curveId, double ratio, ObjectId lineLabelStyleId, ObjectId curveLabelStyleId)
        {
            var db = curveId.Database;
            if (!(db.objects[curveId.h] is Autodesk.AutoCAD.DatabaseServices.Entity)) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.WrongObjectType);
            if (ratio < 0 || ratio > 1) throw new ArgumentException("ratio");
            var l = new GeneralSegmentLabel { FeatureId = curveId, Ratio = ratio, StyleId = lineLabelStyleId, CurveStyleId = curveLabelStyleId };
            return AddToModelSpace(db, l);
        }
    }

    /// <summary>The corridors of the drawing.</summary>
    public partial class CorridorCollection : IEnumerable
    {
        readonly Database db;
        internal CorridorCollection(Database db) { this.db = db; }
        public int Count => db.AllObjects.OfType<Corridor>().Count();
        public IEnumerator GetEnumerator() => db.AllObjects.OfType<Corridor>().Select(c => c.ObjectId).ToList().GetEnumerator();
        public ObjectId Add(string name)
        {
            var c = new Corridor { Name = name };
            return Entity.AddToModelSpace(db, c);
        }
    }

    [Serializable]
    public partial class AppliedAssemblyData { public ObjectId AssemblyId; public List<ObjectId> SubassemblyIds = new List<ObjectId>(); }
    [Serializable]
    public partial class BaselineRegionData { public string Name = ""; public double StartStation, EndStation; public List<AppliedAssemblyData> Applied = new List<AppliedAssemblyData>(); }
    [Serializable]
    public partial class BaselineData { public string Name = ""; public ObjectId AlignmentId; public List<BaselineRegionData> Regions = new List<BaselineRegionData>(); }

    /// <summary>A corridor: baselines along alignments, each with regions where assemblies are applied.</summary>
    [RxName("AeccDbCorridor", "AECC_CORRIDOR")]
    public partial class Corridor : Feature
    {
        internal List<BaselineData> baselines = new List<BaselineData>();
        public BaselineCollection Baselines => new BaselineCollection(this);
    }

    public partial class BaselineCollection : IEnumerable
    {
        readonly Corridor c;
        internal BaselineCollection(Corridor c) { this.c = c; }
        public int Count => c.baselines.Count;
        public IEnumerator GetEnumerator() => c.baselines.Select(b => new Baseline(c, b)).ToList().GetEnumerator();
        public Baseline Add(string name, ObjectId alignmentId)
        {
            c.db?.TransactionManager.TopTransaction?.Touch(c);
            var d = new BaselineData { Name = name, AlignmentId = alignmentId }; c.baselines.Add(d); return new Baseline(c, d);
        }
    }

    public partial class Baseline
    {
        readonly Corridor c; readonly BaselineData d;
        internal Baseline(Corridor c, BaselineData d) { this.c = c; this.d = d; }
        public string Name { get => d.Name; set => d.Name = value; }
        public ObjectId AlignmentId => d.AlignmentId;
        public BaselineRegionCollection BaselineRegions => new BaselineRegionCollection(c, d);
    }

    public partial class BaselineRegionCollection : IEnumerable
    {
        readonly Corridor c; readonly BaselineData d;
        internal BaselineRegionCollection(Corridor c, BaselineData d) { this.c = c; this.d = d; }
        public int Count => d.Regions.Count;
        public IEnumerator GetEnumerator() => d.Regions.Select(r => new BaselineRegion(c, r)).ToList().GetEnumerator();
        /// <summary>A region with the assembly applied: its subassemblies are the assembly's.</summary>
        public BaselineRegion Add(string name, ObjectId assemblyId, double startStation, double endStation)
        {
            c.db?.TransactionManager.TopTransaction?.Touch(c);
            var asm = (Assembly)assemblyId.GetObject(OpenMode.ForRead);
            var r = new BaselineRegionData { Name = name, StartStation = startStation, EndStation = endStation };
            r.Applied.Add(new AppliedAssemblyData { AssemblyId = assemblyId, SubassemblyIds = asm.subassemblies.ToList() });
            d.Regions.Add(r);
            return new BaselineRegion(c, r);
        }
    }

    public partial class BaselineRegion
    {
        readonly Corridor c; readonly BaselineRegionData d;
        internal BaselineRegion(Corridor c, BaselineRegionData d) { this.c = c; this.d = d; }
        public string Name { get => d.Name; set => d.Name = value; }
        public double StartStation => d.StartStation;
        public double EndStation => d.EndStation;
        public ObjectId AssemblyId => d.Applied.Count == 0 ? ObjectId.Null : d.Applied[0].AssemblyId;
        public AppliedAssemblyCollection AppliedAssemblies => new AppliedAssemblyCollection(d);
    }

    public partial class AppliedAssemblyCollection : IEnumerable
    {
        readonly BaselineRegionData d;
        internal AppliedAssemblyCollection(BaselineRegionData d) { this.d = d; }
        public int Count => d.Applied.Count;
        public IEnumerator GetEnumerator() => d.Applied.Select(a => new AppliedAssembly(a)).ToList().GetEnumerator();
    }

    public partial class AppliedAssembly
    {
        readonly AppliedAssemblyData d;
        internal AppliedAssembly(AppliedAssemblyData d) { this.d = d; }
        public ObjectId AssemblyId => d.AssemblyId;
        public AppliedSubassembly[] GetAppliedSubassemblies() => d.SubassemblyIds.Select(i => new AppliedSubassembly(i)).ToArray();
    }

    public partial class AppliedSubassembly
    {
        internal AppliedSubassembly(ObjectId id) { SubassemblyId = id; }
        public ObjectId SubassemblyId { get; }
    }

    /// <summary>An assembly: its subassemblies in order.</summary>
    [RxName("AeccDbAssembly", "AECC_ASSEMBLY")]
    public partial class Assembly : Entity
    {
        internal List<ObjectId> subassemblies = new List<ObjectId>();
        public Point3d Location { get; set; }
        public static ObjectId Create(Database db, string name, Point3d location) => AddToModelSpace(db, new Assembly { Name = name, Location = location });
        /// <summary>Adds a new subassembly of this name and side.</summary>
        public ObjectId AddSubassembly(string name, SubassemblySideType side)
        {
            var s = new Subassembly { Name = name, Side = side, AssemblyId = ObjectId };
            var id = AddToModelSpace(db, s);
            subassemblies.Add(id);
            return id;
        }
        internal override IEnumerable<Point3d> Outline() => new[] { Location };
    }

    [RxName("AeccDbSubassembly", "AECC_SUBASSEMBLY")]
    public partial class Subassembly : Entity
    {
        public SubassemblySideType Side { get; set; } = SubassemblySideType.None;
        public bool HasSide => Side != SubassemblySideType.None;
        public ObjectId AssemblyId { get; internal set; }
    }

    public partial class Alignment
    {
        /// <summary>Station and offset of a point within a tolerance (the tolerance widens nothing here).</summary>
        public void StationOffset(double easting, double northing, double tolerance, ref double station, ref double offset) => StationOffset(easting, northing, ref station, ref offset);
    }

    public partial class SurveyFigure
    {
        public void GetGripPoints(Point3dCollection gripPoints, IntegerCollection snapModes, IntegerCollection geometryIds) { foreach (var p in points) gripPoints.Add(p); }
    }
}

namespace Autodesk.Civil
{
    public enum FeatureLinePointType { AllPoints = 0, PIPoint = 1, ElevationPoint = 2 }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum OrientationReferenceType { Object = 0, View = 1, WorldCoordinateSystem = 2 }
    public enum PointMarkerDisplayType { UseDefaultMarker = 0, UseCustomMarker = 1, UseBlockSymbolForMarker = 2 }

    public partial class PointStyle
    {
        public PointMarkerDisplayType MarkerType { get; set; } = PointMarkerDisplayType.UseDefaultMarker;
        public string MarkerSymbolName { get; set; } = "";
    }

    /// <summary>A label style's behavior: its orientation reference.</summary>
    public partial class LabelStyle
    {
        public OrientationReferenceType Orientation = OrientationReferenceType.Object;
        public LabelStyleProperties Properties => new LabelStyleProperties(this);
    }
    public partial class LabelStyleProperties
    {
        readonly LabelStyle s;
        internal LabelStyleProperties(LabelStyle s) { this.s = s; }
        public LabelStyleBehavior Behavior => new LabelStyleBehavior(s);
    }
    public partial class LabelStyleBehavior
    {
        readonly LabelStyle s;
        internal LabelStyleBehavior(LabelStyle s) { this.s = s; }
        public StyleProperty<OrientationReferenceType> OrientationReference => new StyleProperty<OrientationReferenceType>(() => s.Orientation, v => { s.Database?.TransactionManager.TopTransaction?.Touch(s); s.Orientation = v; });
    }
    /// <summary>A style setting read and written through to its style.</summary>
    public partial class StyleProperty<T>
    {
        readonly Func<T> get; readonly Action<T> set;
        internal StyleProperty(Func<T> get, Action<T> set) { this.get = get; this.set = set; }
        public T Value { get => get(); set => set(value); }
    }

    /// <summary>A label style expression: a named formula of the label styles of one kind.</summary>
    public partial class LabelStyleExpression : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
        public string Kind = "";
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public string ExpressionString { get => expression; set { Database?.TransactionManager.TopTransaction?.Touch(this); expression = value; } }
        internal string expression = "";
    }

    public partial class ExpressionCollection : IEnumerable
    {
        readonly Database db; readonly string kind;
        internal ExpressionCollection(Database db, string kind) { this.db = db; this.kind = kind; }
        List<LabelStyleExpression> Items => db.AllObjects.OfType<LabelStyleExpression>().Where(e => e.Kind == kind).ToList();
        public int Count => Items.Count;
        public LabelStyleExpression Item(string name) => Items.FirstOrDefault(e => e.Name == name) ?? throw new ArgumentException("Expression not found: " + name);
        public LabelStyleExpression Add(string name, string description, string expression)
        {
            var e = new LabelStyleExpression { Kind = kind, Name = name, Description = description, expression = expression };
            db.AddObject(e, db.NamedObjectsDictionaryId);
            return e;
        }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public partial class ProfileCurveLabelStyleRoot
    {
        readonly Database db;
        internal ProfileCurveLabelStyleRoot(Database db) { this.db = db; }
        public LabelStyleCollection LabelStyles => new LabelStyleCollection(db, "ProfileCurve");
        public ExpressionCollection Expressions => new ExpressionCollection(db, "ProfileCurve");
    }

    public partial class ProfileLabelStylesRoot
    {
        readonly Database db;
        internal ProfileLabelStylesRoot(Database db) { this.db = db; }
        public ProfileCurveLabelStyleRoot CurveLabelStyles => new ProfileCurveLabelStyleRoot(db);
    }

    public partial class LabelStylesRoot
    {
        public ProfileLabelStylesRoot ProfileLabelStyles => new ProfileLabelStylesRoot(db);
        public LabelStyleCollection GeneralLineLabelStyles => new LabelStyleCollection(db, "GeneralLine");
        public LabelStyleCollection GeneralCurveLabelStyles => new LabelStyleCollection(db, "GeneralCurve");
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        public Autodesk.Civil.DatabaseServices.CorridorCollection CorridorCollection => new Autodesk.Civil.DatabaseServices.CorridorCollection(Database);
    }
}
