// Stand-in for the host's API: Civil 3D drawing transformation, zone and LandXML settings, kept in one object of
// the drawing (named objects dictionary entry "AeccDbDrawingSettings002") so they are saved with the drawing.
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.Settings
{
    public enum GridScaleFactorType { Unity = 0, UserDefined = 1, ReferencePoint = 2, PrismodialFormula = 3 }
    public enum SpecifyRotationType { Point = 0, Azimuth = 1 }

    /// <summary>The stored values of the drawing's transformation and LandXML settings.</summary>
    public partial class DrawingSettingsRecord : DBObject
    {
        public bool ApplyTransform, ApplySeaLevel, ExportCrossSections;
        public double SeaLevelElevation, GridScaleFactor = 1, RotationToGridAzimuth, RotationToGridNorth;
        public GridScaleFactorType GridScaleFactorComputation;
        public SpecifyRotationType RotationType;
        public Point2d LocalReferencePoint, GridReferencePoint, LocalRotationPoint, GridRotationPoint;
        public string Zone = "";

        const string Key = "AeccDbDrawingSettings002";
        /// <summary>The record of the working drawing (made on first use).</summary>
        internal static DrawingSettingsRecord Current
        {
            get
            {
                var db = HostApplicationServices.WorkingDatabase;
                var nod = (DBDictionary)db.NamedObjectsDictionaryId.Open(OpenMode.ForRead);
                if (nod.Contains(Key)) return (DrawingSettingsRecord)nod.GetAt(Key).Open(OpenMode.ForRead);
                var r = new DrawingSettingsRecord();
                nod.SetAt(Key, r);
                return r;
            }
        }
        /// <summary>Changes a value inside the running transaction (so an abort undoes it).</summary>
        internal static void Change(Action<DrawingSettingsRecord> change)
        {
            var r = Current;
            r.Database.TransactionManager.TopTransaction?.Touch(r);
            change(r);
        }
    }

    public partial class SettingsTransformation
    {
        static DrawingSettingsRecord R => DrawingSettingsRecord.Current;
        static void Set(Action<DrawingSettingsRecord> a) => DrawingSettingsRecord.Change(a);
        public bool ApplySeaLevelScaleFactor { get => R.ApplySeaLevel; set => Set(r => r.ApplySeaLevel = value); }
        public double SeaLevelScaleElevation { get => R.SeaLevelElevation; set => Set(r => r.SeaLevelElevation = value); }
        public GridScaleFactorType GridScaleFactorComputation { get => R.GridScaleFactorComputation; set => Set(r => r.GridScaleFactorComputation = value); }
        public double GridScaleFactor { get => R.GridScaleFactor; set => Set(r => r.GridScaleFactor = value); }
        public Point2d LocalReferencePoint { get => R.LocalReferencePoint; set => Set(r => r.LocalReferencePoint = value); }
        public Point2d GridReferencePoint { get => R.GridReferencePoint; set => Set(r => r.GridReferencePoint = value); }
        public SpecifyRotationType SpecifyRotationType { get => R.RotationType; set => Set(r => r.RotationType = value); }
        public double RotationToGridAzimuth { get => R.RotationToGridAzimuth; set => Set(r => r.RotationToGridAzimuth = value); }
        public double RotationToGridNorth { get => R.RotationToGridNorth; set => Set(r => r.RotationToGridNorth = value); }
        public Point2d LocalRotationPoint { get => R.LocalRotationPoint; set => Set(r => r.LocalRotationPoint = value); }
        public Point2d GridRotationPoint { get => R.GridRotationPoint; set => Set(r => r.GridRotationPoint = value); }
    }

    public partial class SettingsDrawing
    {
        public bool ApplyTransformSettings { get => DrawingSettingsRecord.Current.ApplyTransform; set => DrawingSettingsRecord.Change(r => r.ApplyTransform = value); }
        public SettingsTransformation TransformationSettings { get; } = new SettingsTransformation();
    }

    public partial class SettingsLandXMLExportAlignment
    {
        public bool ExportCrossSections { get => DrawingSettingsRecord.Current.ExportCrossSections; set => DrawingSettingsRecord.Change(r => r.ExportCrossSections = value); }
    }
    public partial class SettingsLandXMLExport { public SettingsLandXMLExportAlignment AlignmentExport { get; } = new SettingsLandXMLExportAlignment(); }
    public partial class SettingsLandXML { public SettingsLandXMLExport Export { get; } = new SettingsLandXMLExport(); }

    public partial class SettingsRoot
    {
        public SettingsLandXML LandXMLSettings { get; } = new SettingsLandXML();
    }
}
