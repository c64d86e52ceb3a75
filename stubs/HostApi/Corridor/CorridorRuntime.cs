// Stand-in for the Civil 3D host's API: the corridor engine's side of a subassembly (SATemplate, CorridorState, parameters).
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public enum CorridorMode { Layout = 1, Preview = 1, kLayoutParametersMode = 1, Design = 2, Draw = 2 }
    public enum CorridorErrorLevel { Information = 0, Warning = 1, kWarning = 1, Error = 2, kSevere = 3 }
    public enum CorridorLayoutModeDisplay { None = 0, kDisplayThisMode = 1 }
    public enum ParamAccessType { Input = 0, Output = 1, ReadOnly = 2 }
    public enum TypeInfoDouble { None = 0, Distance = 1, Length = 2, Grade = 8, Crossfall = 9, Slope = 10, RelSlope = 11 }
    public enum ParamLogicalNameType { None = 0, Surface = 1, Alignment = 2, Profile = 3, OffsetTarget = 4, ElevationTarget = 5 }
    public enum CorridorError : int
    {
        None = 0, NoError = 0, Information = 1, kInfoMsg = 2, kUserMsg1 = 3, Warning = 4,
        UnknownError = unchecked((int)0x80040001), ParameterNotFound = unchecked((int)0x80040002),
        LogicalNameNotFound = unchecked((int)0x80040003), PointNotValid = unchecked((int)0x80040004),
        SurfaceCantBeFound = unchecked((int)0x80040005), OffsetTargetCannotBeFound = unchecked((int)0x80040006),
        OffsetTargetOutOfRange = unchecked((int)0x80040007), ElevationTargetNoSolution = unchecked((int)0x80040008),
        TargetPointNotDefined = unchecked((int)0x80040009), BadParam = unchecked((int)0x80040010),
        InvalidParamValue = unchecked((int)0x80040011), ParameterOutOfRange = unchecked((int)0x80040012),
        ValueShouldNotBeLessThanOrEqualToZero = unchecked((int)0x80040013), BadWidth = unchecked((int)0x80040014),
        BadOptional = unchecked((int)0x80040015), BadTarget = unchecked((int)0x80040016), BadDepth = unchecked((int)0x80040017),
        BadTargetValue = unchecked((int)0x80040018), NoConvergence = unchecked((int)0x80040019),
        PointCantBeFound = unchecked((int)0x8004001A), NullTargetValue = unchecked((int)0x8004001B),
        ParameterIgnored = unchecked((int)0x8004001C), AppError = unchecked((int)0x8004001D),
        AppLayoutModeError = unchecked((int)0x8004001E), AppOptionalMissing = unchecked((int)0x8004001F),
        AppPartialCrossSection = unchecked((int)0x80040020), AppTargetBehindPSS = unchecked((int)0x80040021)
    }

    /// <summary>Base class of a subassembly: the engine calls the public members, which run the *Implement overrides.</summary>
    public abstract partial class SATemplate
    {
        public void GetLogicalNames(CorridorState corridorState) => GetLogicalNamesImplement(corridorState);
        public void GetInputParameters(CorridorState corridorState) => GetInputParametersImplement(corridorState);
        public void GetOutputParameters(CorridorState corridorState) => GetOutputParametersImplement(corridorState);
        public void Draw(CorridorState corridorState) => DrawImplement(corridorState);
        protected virtual void GetLogicalNamesImplement(CorridorState corridorState) { }
        protected virtual void GetInputParametersImplement(CorridorState corridorState) { }
        protected virtual void GetOutputParametersImplement(CorridorState corridorState) { }
        protected virtual void DrawImplement(CorridorState corridorState) { }
    }

    public partial class ParamBase<T>
    {
        public string Name { get; set; }
        public T Value { get; set; }
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public ParamAccessType Access { get; set; }
        public int DisplayOrder { get; set; }
    }
    public partial class ParamLong : ParamBase<int>
    {
        public List<Tuple<string, string, int>> EnumData { get; } = new List<Tuple<string, string, int>>();
        public void AddEnumData(string name, string displayName, int value) => EnumData.Add(Tuple.Create(name, displayName, value));
    }
    public partial class ParamDouble : ParamBase<double> { public TypeInfoDouble TypeInfo { get; set; } }
    public partial class ParamString : ParamBase<string> { }
    public partial class ParamSurface : ParamBase<ObjectId> { }
    public partial class ParamOffsetTarget : ParamBase<WidthOffsetTarget> { }
    public partial class ParamElevationTarget : ParamBase<SlopeElevationTarget> { }

    /// <summary>A marked point. Station and Offset hold its drawing X and Y, which the callers hand to Alignment.StationOffset.</summary>
    public partial class ParamPoint
    {
        public string Name { get; set; }
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
    }

    /// <summary>Named parameters: Add overwrites the value of an existing name; Value throws for a missing name.</summary>
    public partial class ParamCollection<TParam, T> : IEnumerable<TParam> where TParam : ParamBase<T>, new()
    {
        readonly List<TParam> items = new List<TParam>();
        public int Count => items.Count;
        public TParam Add(string name, T value)
        {
            var p = Find(name);
            if (p == null) { p = new TParam { Name = name, DisplayName = name }; items.Add(p); }
            p.Value = value;
            return p;
        }
        public T Value(string name)
        {
            var p = Find(name);
            if (p == null) throw new KeyNotFoundException("Parameter not found: " + name);
            return p.Value;
        }
        public bool Contains(string name) => Find(name) != null;
        public TParam this[string name] => Find(name) ?? throw new KeyNotFoundException("Parameter not found: " + name);
        TParam Find(string name) => items.Find(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        public IEnumerator<TParam> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
    public partial class ParamLongCollection : ParamCollection<ParamLong, int> { }
    public partial class ParamDoubleCollection : ParamCollection<ParamDouble, double> { }
    public partial class ParamStringCollection : ParamCollection<ParamString, string> { }
    public partial class ParamSurfaceCollection : ParamCollection<ParamSurface, ObjectId> { }
    public partial class ParamOffsetTargetCollection : ParamCollection<ParamOffsetTarget, WidthOffsetTarget> { }
    public partial class ParamElevationTargetCollection : ParamCollection<ParamElevationTarget, SlopeElevationTarget> { }

    public partial class ParamPointCollection : IEnumerable<ParamPoint>
    {
        readonly List<ParamPoint> items = new List<ParamPoint>();
        public int Count => items.Count;
        public ParamPoint Add(string name, double x, double y, double elevation)
        {
            var p = new ParamPoint { Name = name, Station = x, Offset = y, Elevation = elevation };
            items.RemoveAll(q => q.Name == name); items.Add(p); return p;
        }
        public ParamPoint this[string name] => items.Find(p => p.Name == name) ?? throw new KeyNotFoundException("Marked point not found: " + name);
        public IEnumerator<ParamPoint> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>One message a subassembly recorded.</summary>
    public partial class CorridorErrorRecord
    {
        public CorridorError Error; public CorridorErrorLevel Level; public string Description; public string Source;
        public override string ToString() => Level + " " + Error + " [" + Source + "] " + Description;
    }

    /// <summary>The state the engine hands a subassembly: its origin, mode, parameters and the geometry it draws.</summary>
    public partial class CorridorState
    {
        public CorridorMode Mode { get; set; } = CorridorMode.Layout;
        public ObjectId CurrentAlignmentId { get; set; }
        public double CurrentStation { get; set; }
        public double CurrentOffset { get; set; }
        public double CurrentElevation { get; set; }
        public double CurrentRegionStartStation { get; set; }
        public double CurrentRegionEndStation { get; set; }
        public CorridorLayoutModeDisplay LayoutModeDisplayType { get; set; }

        public ParamLongCollection ParamsLong { get; } = new ParamLongCollection();
        public ParamDoubleCollection ParamsDouble { get; } = new ParamDoubleCollection();
        public ParamStringCollection ParamsString { get; } = new ParamStringCollection();
        public ParamSurfaceCollection ParamsSurface { get; } = new ParamSurfaceCollection();
        public ParamOffsetTargetCollection ParamsOffsetTarget { get; } = new ParamOffsetTargetCollection();
        public ParamElevationTargetCollection ParamsElevationTarget { get; } = new ParamElevationTargetCollection();
        public ParamPointCollection ParamsPoint { get; } = new ParamPointCollection();

        PointCollection points = new PointCollection();
        public PointCollection Points { get { points.Station = CurrentStation; return points; } }
        public LinkCollection Links { get; } = new LinkCollection();
        public ShapeCollection Shapes { get; } = new ShapeCollection();
        public List<CorridorErrorRecord> Errors { get; } = new List<CorridorErrorRecord>();

        public bool AxisOfRotation { get; private set; }
        public double AxisOfRotationSlope { get; private set; }
        public SuperelevationCrossSegmentType AxisOfRotationSegment { get; private set; }
        public bool AxisOfRotationReversed { get; private set; }
        public uint AxisOfRotationCrownPoint { get; private set; }

        /// <summary>
        /// In this stub the display argument is ignored and the message is only appended to Errors,
        /// whereas in Civil 3D this flag decides whether the message is also shown to the user in
        /// the event viewer.
        /// </summary>
        public void RecordError(CorridorError error, CorridorErrorLevel level, string description, string source, bool display)
            => Errors.Add(new CorridorErrorRecord { Error = error, Level = level, Description = description, Source = source });

        public void SetAxisOfRotationInformation(bool supportsAOR, double slope, SuperelevationCrossSegmentType segment, bool reversed)
        { AxisOfRotation = supportsAOR; AxisOfRotationSlope = slope; AxisOfRotationSegment = segment; AxisOfRotationReversed = reversed; }

        public void SetAxisOfRotationCrownPoint(uint pointIndex) => AxisOfRotationCrownPoint = pointIndex;
    }
}
