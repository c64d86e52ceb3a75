// Stand-in for the host's API: AutoCAD palette sets (a tool window holding named palettes, each a hosted control).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    [Flags]
    public enum DockSides { None = 0, Left = 0x1000, Right = 0x2000, Top = 0x4000, Bottom = 0x8000 }

    public partial class Palette
    {
        internal Palette(string name, Control control) { Name = name; Control = control; }
        public string Name { get; set; }
        internal Control Control { get; private set; }
    }

    /// <summary>A palette set: a floating window with one tab per palette; it is shown while Visible is true.</summary>
    public partial class PaletteSet
    {
        private readonly List<Palette> _palettes = new List<Palette>();
        private Form _window;
        private TabControl _tabs;

        public PaletteSet(string name, Guid toolId)
        {
            Name = name;
            ToolId = toolId;
            Size = new Size(300, 300);
        }

        public string Name { get; set; }
        public Guid ToolId { get; private set; }
        /// <summary>
        /// Dock and DockEnabled are only stored: the window always floats, whereas AutoCAD docks
        /// the set on the sides they name.
        /// </summary>
        public DockSides Dock { get; set; }
        public DockSides DockEnabled { get; set; }
        public Size Size { get; set; }
        public Size MinimumSize { get; set; }
        public bool KeepFocus { get; set; }
        public int Count { get { return _palettes.Count; } }
        public Palette this[int index] { get { return _palettes[index]; } }

        public Palette Add(string name, Control control)
        {
            Palette palette = new Palette(name, control);
            _palettes.Add(palette);
            if (_tabs != null) AddTab(palette);
            return palette;
        }

        public void Remove(int index)
        {
            Palette palette = _palettes[index];
            _palettes.RemoveAt(index);
            if (_tabs != null)
                foreach (TabPage page in _tabs.TabPages)
                    if (page.Tag == palette) { _tabs.TabPages.Remove(page); break; }
        }

        public bool Visible
        {
            get { return _window != null && _window.Visible; }
            set
            {
                if (value && _window == null)
                {
                    // Size and MinimumSize are copied only when the window is first made, so later
                    // changes leave it as it is; in AutoCAD, setting Size resizes the set.
                    _window = new Form { Text = Name, Size = Size, MinimumSize = MinimumSize, FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false };
                    _tabs = new TabControl { Dock = DockStyle.Fill };
                    _window.Controls.Add(_tabs);
                    foreach (Palette palette in _palettes) AddTab(palette);
                    _window.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; _window.Hide(); } };
                }
                if (_window != null)
                {
                    if (value) _window.Show(); else _window.Hide();
                }
            }
        }

        /// <summary>Lays out the window again (no dock sites in the stand-in: the set floats).</summary>
        public void RecalculateDockSiteLayout()
        {
            if (_window != null) _window.PerformLayout();
        }

        private void AddTab(Palette palette)
        {
            TabPage page = new TabPage(palette.Name) { Tag = palette };
            palette.Control.Dock = DockStyle.Fill;
            page.Controls.Add(palette.Control);
            _tabs.TabPages.Add(page);
        }
    }
}
