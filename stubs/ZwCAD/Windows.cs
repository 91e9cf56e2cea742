// A stand-in of ZWCAD's ZwSoft.ZwCAD.Windows for the G-Irudia plug-in: the palette set (a floating WinForms window
// holding the added controls) and the main window's handle object.
using System;
using System.Drawing;
using System.Windows.Forms;
using ZwSoft.ZwCAD.ApplicationServices;

namespace ZwSoft.ZwCAD.Windows
{
    [Flags]
    public enum PaletteSetStyles { ShowPropertiesMenu = 2, ShowAutoHideButton = 4, ShowCloseButton = 8, SingleRowDock = 0x1000 }

    public enum DockSides { None = 0 }

    public class Palette
    {
        internal Palette(string name) { Name = name; }
        public string Name { get; set; }
    }

    public class PaletteSet
    {
        readonly Form form;

        public PaletteSet(string name, Guid toolId)
        {
            Name = name;
            form = new Form { Text = name, FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false, Owner = Host.Window };
            // Closing only hides it, as a palette does.
            form.FormClosing += (s, e) =>
            {
                if (e.CloseReason != CloseReason.UserClosing) return;
                e.Cancel = true;
                form.Hide();
            };
        }

        public string Name { get; set; }
        public PaletteSetStyles Style { get; set; }
        public bool KeepFocus { get; set; }
        // Sizes are those of the palette's content; the window's frame comes on top.
        public Size MinimumSize { get => form.MinimumSize - Frame; set => form.MinimumSize = value + Frame; }
        public Size Size { get => form.ClientSize; set => form.ClientSize = value; }
        Size Frame => form.Size - form.ClientSize;
        public bool Visible { get => form.Visible; set => form.Visible = value; }
        // It always floats.
        public DockSides Dock => DockSides.None;

        public Palette Add(string name, Control control)
        {
            // The palette is never smaller than its content as laid out in this host's fonts.
            form.MinimumSize = new Size(Math.Max(control.Width, MinimumSize.Width), Math.Max(control.Height, MinimumSize.Height)) + Frame;
            control.Dock = DockStyle.Fill;
            form.Controls.Add(control);
            return new Palette(name);
        }
    }

    public class Window
    {
        readonly Form form;
        internal Window(Form form) { this.form = form; }
        public string Text => form.Text;
    }
}
