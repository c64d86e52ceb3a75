// Stand-in for the host's API: Civil 3D drawing settings (unit and zone, ambient units) as plain data, metric by default.
using Autodesk.Civil.Settings;

namespace Autodesk.Civil
{
    public enum LinearUnitType { Meter = 2, Kilometer = 20, Decimeter = 23, Centimeter = 24, Millimeter = 25, Foot = 30, Inch = 31, Yard = 33, Mile = 44 }
    public enum AngleUnitType { Radian = 178, Degree = 179, Grad = 180 }
    public enum AreaUnitType { SquareMeter = 55, SquareFoot = 56, Acre = 57, Hectare = 61, SquareKilometer = 75, SquareMile = 83, SquareYard = 93 }
    public enum VolumeUnitType { CubicMeter = 96, CubicFoot = 130, CubicYard = 153 }
    public enum TimeUnitType { Second = 300, Minute = 301, Hour = 302, Day = 303, Year = 304 }
    public enum SpeedUnitType { MetersPerSecond = 0, KilometersPerHour = 1, FeetPerSecond = 2, MilesPerHour = 3 }
    public enum AccelerationUnitType { MeterPerSecondSquared = 202, FootPerSecondSquared = 203 }
    public enum PressureUnitType { Pascal = 13, Kilopascal = 240, Megapascal = 241, PSI = 242, Bar = 261 }
    public enum DirectionMeasurementType { Bearings = 2785, NorthAzimuth = 2786, SouthAzimuth = 2787 }
    public enum DrawingUnitType { Meters = 2, Feet = 30 }
    public enum ImperialToMetricConversionType { InternationalFoot = 536870912, UsSurveyFoot = 1073741824 }
}

namespace Autodesk.Civil.Settings
{
    /// <summary>A setting's value.</summary>
    public partial class Property<T>
    {
        public Property(T value) { Value = value; }
        public T Value { get; set; }
    }

    public partial class SettingsUnit<T>
    {
        public SettingsUnit(T unit) { Unit = new Property<T>(unit); }
        public Property<T> Unit { get; private set; }
    }

    public partial class SettingsDirection : SettingsUnit<AngleUnitType>
    {
        public SettingsDirection() : base(AngleUnitType.Degree) { MeasurementType = new Property<DirectionMeasurementType>(DirectionMeasurementType.Bearings); }
        public Property<DirectionMeasurementType> MeasurementType { get; private set; }
    }

    public partial class SettingsAmbient
    {
        /// <summary>
        /// Every ambient unit here starts from the fixed metric value written beside it, not from
        /// the settings stored in the drawing as in Civil 3D.
        /// </summary>
        public SettingsUnit<AngleUnitType> Angle { get; } = new SettingsUnit<AngleUnitType>(AngleUnitType.Degree);
        public SettingsUnit<LinearUnitType> Distance { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<AreaUnitType> Area { get; } = new SettingsUnit<AreaUnitType>(AreaUnitType.SquareMeter);
        public SettingsUnit<LinearUnitType> Coordinate { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<TimeUnitType> Time { get; } = new SettingsUnit<TimeUnitType>(TimeUnitType.Second);
        public SettingsUnit<LinearUnitType> Dimension { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<LinearUnitType> Elevation { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<VolumeUnitType> Volume { get; } = new SettingsUnit<VolumeUnitType>(VolumeUnitType.CubicMeter);
        public SettingsUnit<SpeedUnitType> Speed { get; } = new SettingsUnit<SpeedUnitType>(SpeedUnitType.KilometersPerHour);
        public SettingsUnit<AngleUnitType> LatLong { get; } = new SettingsUnit<AngleUnitType>(AngleUnitType.Degree);
        public SettingsUnit<LinearUnitType> Station { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<AccelerationUnitType> Acceleration { get; } = new SettingsUnit<AccelerationUnitType>(AccelerationUnitType.MeterPerSecondSquared);
        public SettingsUnit<PressureUnitType> Pressure { get; } = new SettingsUnit<PressureUnitType>(PressureUnitType.Kilopascal);
        public SettingsDirection Direction { get; } = new SettingsDirection();
    }

    public partial class SettingsUnitZone
    {
        public string CoordinateSystemCode { get => DrawingSettingsRecord.Current.Zone ?? ""; set => DrawingSettingsRecord.Change(r => r.Zone = value); }
        /// <summary>
        /// These three start from fixed values (meters, degrees, international foot) rather than
        /// from the drawing's own unit and zone settings, as they do in Civil 3D.
        /// </summary>
        public DrawingUnitType DrawingUnits { get; set; } = DrawingUnitType.Meters;
        public AngleUnitType AngularUnits { get; set; } = AngleUnitType.Degree;
        public ImperialToMetricConversionType ImperialToMetricConversion { get; set; } = ImperialToMetricConversionType.InternationalFoot;
    }

    public partial class SettingsDrawing
    {
        public SettingsUnitZone UnitZoneSettings { get; } = new SettingsUnitZone();
        public SettingsAmbient AmbientSettings { get; } = new SettingsAmbient();
    }

    public partial class SettingsRoot
    {
        public SettingsDrawing DrawingSettings { get; } = new SettingsDrawing();
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        private SettingsRoot _settings;
        public SettingsRoot Settings { get { return _settings ?? (_settings = new SettingsRoot()); } }
    }
}
