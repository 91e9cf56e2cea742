// The menu groups of the ZWCAD stand-in (Application.MenuGroups, used late-bound by the plug-in): Load reads a menu
// source (.mns) file; each of its toolbars is a ToolStrip in the main window, shown while Visible, whose buttons run
// their macros on the command line.
//   [_Toolbar("Name", _Floating, _Show, ...)]            starts a toolbar (_Hide: hidden)
//   ID_x [_Button("Label", "small.ico", "large.ico")]^C^CCOMMAND   a button; ^C cancels, then the command is typed
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ZwSoft.ZwCAD.ApplicationServices
{
    internal class MenuGroups
    {
        readonly List<MenuGroup> groups = new List<MenuGroup>();
        public int Count => groups.Count;
        public MenuGroup this[int index] => groups[index];

        public MenuGroup Load(string path)
        {
            var group = new MenuGroup { MenuFileName = path };
            Toolbar bar = null;
            foreach (var line in File.ReadAllLines(path.Replace('\\', '/')))
            {
                var t = Regex.Match(line, @"\[_Toolbar\(""([^""]*)""(.*)\)\]");
                var b = Regex.Match(line, @"\[_Button\(""([^""]*)""\s*,\s*""([^""]*)""[^\]]*\)\](.*)");
                if (t.Success) group.Toolbars.Add(bar = new Toolbar(t.Groups[1].Value, !t.Groups[2].Value.Contains("_Hide")));
                else if (b.Success && bar != null) bar.AddButton(b.Groups[1].Value, b.Groups[2].Value, b.Groups[3].Value);
            }
            groups.Add(group);
            return group;
        }
    }

    internal class MenuGroup
    {
        public string MenuFileName { get; set; }
        public ToolbarList Toolbars { get; } = new ToolbarList();
    }

    internal class ToolbarList
    {
        readonly List<Toolbar> bars = new List<Toolbar>();
        public int Count => bars.Count;
        public Toolbar this[int index] => bars[index];
        internal void Add(Toolbar bar) => bars.Add(bar);
    }

    internal class Toolbar
    {
        readonly ToolStrip strip = new ToolStrip();

        internal Toolbar(string name, bool visible)
        {
            Name = name;
            Visible = visible;
            Host.Window.Controls.Add(strip);
        }

        public string Name { get; }
        // The toolbar's own setting, also while the main window is hidden (tests).
        bool visible;
        public bool Visible { get => visible; set => strip.Visible = visible = value; }

        internal void AddButton(string label, string image, string macro)
        {
            Image icon = null;
            try { icon = Image.FromStream(new MemoryStream(File.ReadAllBytes(image))); } catch { }
            var button = new ToolStripButton(label, icon) { DisplayStyle = icon == null ? ToolStripItemDisplayStyle.Text : ToolStripItemDisplayStyle.Image, ToolTipText = label };
            button.Click += (s, e) =>
            {
                var m = macro.Trim();
                for (; m.StartsWith("^C"); m = m.Substring(2)) if (Host.Waiting > 0) Host.Answers.Enqueue(Host.Esc);
                foreach (var part in m.Split(';').Where(p => p.Trim() != "")) Host.Submit(part.Trim());
            };
            strip.Items.Add(button);
        }
    }
}
