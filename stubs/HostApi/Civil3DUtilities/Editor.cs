// Stand-in for the host's API: the editor's prompt event arguments (the events are not raised by the stand-in's
// editor) and the AutoCAD color dialog (a plain dialog with a list of the 255 indexed colors).
using System;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public partial class PromptEntityOptionsEventArgs : EventArgs { public PromptEntityOptions Options { get; internal set; } }
    public partial class PromptEntityResultEventArgs : EventArgs { public PromptEntityResult Result { get; internal set; } }
    public partial class PromptSelectionOptionsEventArgs : EventArgs { public PromptSelectionOptions Options { get; internal set; } }
    public partial class PromptSelectionResultEventArgs : EventArgs { public PromptSelectionResult Result { get; internal set; } }
    public partial class SelectionAddedEventArgs : EventArgs
    {
        public SelectionSet Selection { get; internal set; }
        public SelectionSet AddedObjects { get; internal set; }
        /// <summary>
        /// Does nothing in this stub, so no object leaves the selection; in AutoCAD it drops the
        /// object at that index from the objects being added.
        /// </summary>
        public void Remove(int index) { }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>The color dialog: picks an indexed color (1-255) from a list.</summary>
    public partial class ColorDialog
    {
        public enum ColorTabs { ACITab = 1, TrueColorTab = 2, ColorBookTab = 4 }
        public Autodesk.AutoCAD.Colors.Color Color { get; set; } = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7);
        public bool IncludeByBlockByLayer { get; set; }
        /// <summary>
        /// The tabs are ignored here, as is IncludeByBlockByLayer; AutoCAD shows only the chosen
        /// tabs.
        /// </summary>
        public void SetDialogTabs(ColorTabs tabs) { }
        public DialogResult ShowDialog()
        {
            using (var f = new Form { Text = "Select Color", Width = 260, Height = 360, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen })
            {
                var list = new ListBox { Dock = DockStyle.Top, Height = 260, Name = "lstColors" };
                list.Items.AddRange(Enumerable.Range(1, 255).Select(i => (object)("Color " + i)).ToArray());
                if (Color.ColorIndex >= 1 && Color.ColorIndex <= 255) list.SelectedIndex = Color.ColorIndex - 1;
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 40, Top = 270 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 130, Top = 270 };
                f.Controls.AddRange(new Control[] { list, ok, cancel });
                f.AcceptButton = ok; f.CancelButton = cancel;
                var r = f.ShowDialog();
                if (r == DialogResult.OK && list.SelectedIndex >= 0) Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, (short)(list.SelectedIndex + 1));
                return r;
            }
        }
    }
}
