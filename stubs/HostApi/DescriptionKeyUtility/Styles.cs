// Stand-in for the host's API: Civil 3D point styles and point label styles, kept as named objects of the drawing,
// and the drawing's ambient angle format/precision and unitless precision settings.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Settings;

namespace Autodesk.Civil
{
    public enum AngleFormatType { DecimalDegrees = 2468, DegreesMinutesSecondsDecimal = 2469, DegreesMinutesSecondsSpaced = 2470, DegreesMinutesSeconds = 2471 }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public partial class PointStyle : StyleBase { }

    /// <summary>A label style; Kind tells which objects it labels ("Point", ...).</summary>
    public partial class LabelStyle : StyleBase
    {
        public string Kind { get; set; } = "";
    }

    public partial class PointStyleCollection : NamedObjectCollection<PointStyle>
    {
        internal PointStyleCollection(Database db) : base(db) { }
        protected override string NameOf(PointStyle o) => o.Name;
        public ObjectId Add(string name) => AddNew(name, new PointStyle { Name = name });
    }

    public partial class LabelStyleCollection : NamedObjectCollection<LabelStyle>
    {
        readonly string kind;
        internal LabelStyleCollection(Database db, string kind) : base(db) { this.kind = kind; }
        protected override bool Includes(LabelStyle o) => o.Kind == kind;
        protected override string NameOf(LabelStyle o) => o.Name;
        public ObjectId Add(string name) => AddNew(name, new LabelStyle { Name = name, Kind = kind });
    }

    public partial class PointLabelStyleRoot
    {
        readonly Database db;
        internal PointLabelStyleRoot(Database db) { this.db = db; }
        public LabelStyleCollection LabelStyles => new LabelStyleCollection(db, "Point");
    }

    public partial class LabelStylesRoot
    {
        readonly Database db;
        internal LabelStylesRoot(Database db) { this.db = db; }
        public PointLabelStyleRoot PointLabelStyles => new PointLabelStyleRoot(db);
    }

    /// <summary>The point and label style collections of the working drawing (the active Civil document's).</summary>
    public partial class StylesRoot
    {
        static Database Db => HostApplicationServices.WorkingDatabase ?? Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument?.Database;
        public PointStyleCollection PointStyles => new PointStyleCollection(Db);
        public LabelStylesRoot LabelStyles => new LabelStylesRoot(Db);
    }
}

namespace Autodesk.Civil.Settings
{
    public partial class SettingsUnit<T>
    {
        Property<AngleFormatType> format;
        Property<int> precision;
        /// <summary>The display format (angles).</summary>
        public Property<AngleFormatType> Format => format ?? (format = new Property<AngleFormatType>(AngleFormatType.DecimalDegrees));
        public Property<int> Precision => precision ?? (precision = new Property<int>(4));
    }

    public partial class SettingsUnitless
    {
        public Property<int> Precision { get; } = new Property<int>(3);
    }

    public partial class SettingsAmbient
    {
        public SettingsUnitless Unitless { get; } = new SettingsUnitless();
    }
}
