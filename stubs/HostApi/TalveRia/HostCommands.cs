// Stand-in for the host's API: the host commands the section surface editor sends. SELECT makes the previous
// selection; the Civil event viewer, section sources and sample line group properties print what their dialogs show.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    internal static class SectionHostCommands
    {
        static Document Doc => Application.DocumentManager.MdiActiveDocument;

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            HostRunner.BuiltIns["SELECT"] = Select;
            HostRunner.BuiltIns["AeccShowEventViewer"] = () =>
            {
                // The Event Viewer command prints the logged lines to the console, where Civil 3D
                // opens its Event Viewer window.
                Console.WriteLine("Event Viewer (" + AeccEventLog.Lines.Count + " events)");
                foreach (var l in AeccEventLog.Lines) Console.WriteLine("  " + l);
            };
            HostRunner.BuiltIns["AeccSampleSectionSources"] = () =>
            {
                var g = GroupOfSelection(); if (g == null) return;
                Console.WriteLine("Section Sources of sample line group " + g.Name + ":");
                foreach (SectionSource s in g.GetSectionSources())
                    Console.WriteLine("  " + NameOf(s.SourceId) + "\tsampled: " + s.IsSampled + "\tstyle: " + NameOf(s.StyleId));
            };
            HostRunner.BuiltIns["AeccEditSamplelineGroupProps"] = () =>
            {
                var g = GroupOfSelection(); if (g == null) return;
                // Prints the group's name, alignment and sample lines to the console, where Civil
                // 3D opens the Sample Line Group Properties dialog.
                Console.WriteLine("Sample Line Group Properties - " + g.Name + " (alignment " + NameOf(g.ParentAlignmentId) + ")");
                foreach (var l in g.SampleLines) Console.WriteLine("  " + l.Name + "\tstation " + l.Station.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) + "\tsections: " + l.Sections.Count);
            };
        }

        static string NameOf(ObjectId id)
        {
            if (!id.IsValid) return "";
            var o = id.Database.objects[id.h];
            return (o as Autodesk.Civil.DatabaseServices.Entity)?.Name ?? (o as Autodesk.Civil.DatabaseServices.Styles.StyleBase)?.Name ?? "";
        }

        /// <summary>SELECT: objects by handle or point until an empty item; they become the previous selection.</summary>
        static void Select()
        {
            var ids = new List<ObjectId>();
            Console.Write("Select objects: ");
            string s;
            while (!string.IsNullOrEmpty(s = HostInput.ReadLine()))
            {
                var id = Doc.Editor.Pick(s, out _);
                if (!id.IsNull) ids.Add(id);
            }
            Console.WriteLine(ids.Count + " found");
            Doc.Editor.SetImpliedSelection(ids.ToArray());
        }

        /// <summary>The sample line group of the selected object (given as "_previous" or a handle), then Enter.</summary>
        static SampleLineGroup GroupOfSelection()
        {
            var s = HostInput.ReadLine() ?? "";
            var ids = s.TrimStart('_').Equals("previous", StringComparison.OrdinalIgnoreCase) || s.Equals("P", StringComparison.OrdinalIgnoreCase)
                ? (Doc.Editor.SelectPrevious().Value?.GetObjectIds() ?? new ObjectId[0]) : new[] { Doc.Editor.Pick(s, out _) };
            while (!string.IsNullOrEmpty(HostInput.ReadLine())) { }
            foreach (var id in ids.Where(i => i.IsValid))
            {
                var o = id.Database.objects[id.h];
                if (o is SectionView v) o = id.Database.objects[v.sampleLineId.h];
                if (o is SampleLine l) return l.Group;
                if (o is SampleLineGroup g) return g;
            }
            Console.WriteLine("No sample line group selected.");
            return null;
        }
    }
}
