// Stand-in for the Civil 3D host's API: corridor work against the drawing's alignments and TIN surfaces.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class WidthOffsetTarget
    {
        /// <summary>Offset of the target from the alignment at the station; throws when it is not on the given side.</summary>
        public double GetDistanceToAlignment(ObjectId alignmentId, double station, AlignmentSide side, ref double x, ref double y)
        {
            double offset = TargetTable.Interpolate(Stations, Offsets, station);
            if ((side == AlignmentSide.Left && offset > 0) || (side == AlignmentSide.Right && offset < 0))
                throw new InvalidOperationException("Offset target " + Name + " is not on the " + side + " side.");
            var aln = CorridorState.OpenAlignment(alignmentId);
            if (aln != null) aln.PointLocation(station, offset, ref x, ref y);
            return offset;
        }
    }
}

namespace Autodesk.Civil.Runtime
{
    public partial class CorridorState
    {
        /// <summary>
        /// Where a line from the given point (station, offset, elevation) with the given slope (rise per unit run
        /// outward; to the right when lookRight, else to the left) first meets the surface in the section at that
        /// station. A slope beyond +/-1e6 is vertical. Nothing when the line does not meet the surface.
        /// </summary>
        public IPoint IntersectSurface(ObjectId surfaceId, ObjectId alignmentId, IPoint origin, bool lookRight, double slope)
        {
            var surface = OpenObject(surfaceId) as TinSurface;
            var alignment = OpenAlignment(alignmentId);
            if (surface == null || alignment == null) throw new ArgumentException("IntersectSurface needs a TIN surface and an alignment.");
            double dir = lookRight ? 1 : -1;
            if (Math.Abs(slope) >= 1e6)
            {
                double x = 0, y = 0; alignment.PointLocation(origin.Station, origin.Offset, ref x, ref y);
                double z;
                try { z = surface.FindElevationAtXY(x, y); } catch { return null; }
                if ((slope < 0 && z <= origin.Elevation) || (slope > 0 && z >= origin.Elevation))
                    return new PointInMem(origin.Station, origin.Offset, z);
                return null;
            }
            var section = surface.SampleSection(alignment, origin.Station, origin.Offset, origin.Offset + dir * SearchDistance);
            double prevD = double.NaN, prevF = 0;
            foreach (var s in section)
            {
                if (s[2] != 0) prevD = double.NaN;
                double d = (s[0] - origin.Offset) * dir;
                double f = origin.Elevation + slope * d - s[1];
                if (Math.Abs(f) < 1e-9) return new PointInMem(origin.Station, s[0], s[1]);
                if (!double.IsNaN(prevD) && Math.Sign(f) != Math.Sign(prevF))
                {
                    double t = prevF / (prevF - f), dd = prevD + t * (d - prevD);
                    return new PointInMem(origin.Station, origin.Offset + dir * dd, origin.Elevation + slope * dd);
                }
                prevD = d; prevF = f;
            }
            return null;
        }

        /// <summary>How far IntersectSurface looks from its start point.</summary>
        public static double SearchDistance = 1000.0;

        internal static DBObject OpenObject(ObjectId id)
        {
            if (id.IsNull) return null;
            return HostApplicationServices.WorkingDatabase.TransactionManager.GetObject(id, OpenMode.ForRead, false);
        }
        internal static Alignment OpenAlignment(ObjectId id) => OpenObject(id) as Alignment;
    }
}
