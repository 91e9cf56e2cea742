// The main window of the ZWCAD stand-in: the drawing view (raster images at their corners, polylines, the jig's entity,
// temporary vectors; wheel zoom, left/middle-drag pan), the command-line history and the command line.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.ApplicationServices
{
    internal class MainForm : Form
    {
        internal readonly DrawingView View = new DrawingView { Dock = DockStyle.Fill };
        internal readonly TextBox History = new TextBox { Dock = DockStyle.Bottom, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Height = 90 };
        readonly TextBox commandLine = new TextBox { Dock = DockStyle.Bottom };
        // Runs the commands typed while another was running.
        readonly Timer pending = new Timer { Interval = 100, Enabled = true };

        public MainForm()
        {
            Text = "ZwCAD";
            Size = new Size(1024, 768);
            Controls.AddRange(new Control[] { View, History, commandLine });
            // Keys typed over the drawing view go to the command line too.
            KeyPreview = true;
            KeyDown += (s, e) =>
            {
                if (e.KeyCode != Keys.Enter && e.KeyCode != Keys.Escape || ActiveControl != commandLine && ActiveControl != View) return;
                e.SuppressKeyPress = true;
                var line = e.KeyCode == Keys.Escape ? Host.Esc : commandLine.Text;
                commandLine.Text = "";
                Host.Submit(line);
            };
            KeyPress += (s, e) =>
            {
                if (ActiveControl != View || char.IsControl(e.KeyChar)) return;
                commandLine.AppendText(e.KeyChar.ToString());
                e.Handled = true;
            };
            pending.Tick += (s, e) => Host.RunPending();
            FormClosing += (s, e) => Host.Quit();
        }

        protected override void Dispose(bool disposing)
        {
            // From the finalizer (process exit with the window still open) Mono's drawing is already gone: nothing to do.
            if (!disposing) return;
            pending.Dispose();
            base.Dispose(disposing);
        }
    }

    internal class DrawingView : Control
    {
        Point last, down;
        bool panning;

        public DrawingView()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
            BackColor = Color.FromArgb(33, 40, 48);
        }

        static Document Doc => Application.DocumentManager.MdiActiveDocument;
        double UnitsPerPixel => Doc.ViewHeight / Doc.ScreenSize.Height;

        PointF ToScreen(double x, double y) =>
            new PointF((float)(ClientSize.Width / 2.0 + (x - Doc.ViewCenter.X) / UnitsPerPixel), (float)(ClientSize.Height / 2.0 - (y - Doc.ViewCenter.Y) / UnitsPerPixel));
        PointF ToScreen(Point3d p) => ToScreen(p.X, p.Y);

        Point2d ToWorld(Point p) =>
            new Point2d(Doc.ViewCenter.X + (p.X - ClientSize.Width / 2.0) * UnitsPerPixel, Doc.ViewCenter.Y - (p.Y - ClientSize.Height / 2.0) * UnitsPerPixel);

        static string Format(Point2d p) => p.X.ToString("R", CultureInfo.InvariantCulture) + "," + p.Y.ToString("R", CultureInfo.InvariantCulture);

        protected override void OnPaint(PaintEventArgs e)
        {
            var doc = Doc;
            if (doc == null) return;
            var g = e.Graphics;
            bool frames = doc.Database.ImageFrame != FrameSetting.ImageFrameOff;
            foreach (var ent in doc.Database.Model.Entities.ToArray()) Draw(g, ent, frames);
            if (doc.Editor.JigEntity != null) Draw(g, doc.Editor.JigEntity, frames);
            foreach (var v in doc.Editor.Vectors)
                using (var pen = new Pen(Aci(v.Color)))
                    g.DrawLine(pen, ToScreen(v.From), ToScreen(v.To));
        }

        void Draw(Graphics g, Entity ent, bool frames)
        {
            if (ent.IsErased) return;
            if (ent is RasterImage img && img.ImageDefId.Object is RasterImageDef def && !def.IsErased)
            {
                var o = img.Orientation;
                var c = new[] { o.Origin + o.Yaxis, o.Origin + o.Yaxis + o.Xaxis, o.Origin + o.Xaxis, o.Origin }.Select(ToScreen).ToArray();
                var bounds = RectangleF.FromLTRB(c.Min(p => p.X), c.Min(p => p.Y), c.Max(p => p.X), c.Max(p => p.Y));
                if (!bounds.IntersectsWith(ClientRectangle)) return;
                if (img.ShowImage && def.Image != null)
                {
                    if ((img.DisplayOptions & ImageDisplayOptions.Transparent) == 0) g.FillPolygon(Brushes.White, c);
                    g.DrawImage(def.Image, new[] { c[0], c[1], c[3] });
                }
                if (frames) g.DrawPolygon(Pens.White, c);
            }
            else if (ent is Polyline pl && pl.NumberOfVertices > 1)
            {
                using (var pen = new Pen(Color.White))
                    g.DrawLines(pen, pl.Points.Select(p => ToScreen(p.X, p.Y)).ToArray());
            }
        }

        // AutoCAD colour index: 1-6 the primaries, 10-249 hues in 15 degree steps.
        static Color Aci(int i)
        {
            if (i >= 1 && i <= 6) return new[] { Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Magenta }[i - 1];
            if (i < 10 || i > 249) return Color.White;
            double h = (i / 10 - 1) * 15 / 60.0, x = 1 - Math.Abs(h % 2 - 1);
            var rgb = h < 1 ? new[] { 1, x, 0 } : h < 2 ? new[] { x, 1, 0 } : h < 3 ? new[] { 0, 1, x } : h < 4 ? new[] { 0, x, 1 } : h < 5 ? new[] { x, 0, 1 } : new[] { 1, 0, x };
            return Color.FromArgb((int)(rgb[0] * 255), (int)(rgb[1] * 255), (int)(rgb[2] * 255));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            last = down = e.Location;
            panning = e.Button == MouseButtons.Left || e.Button == MouseButtons.Middle;
        }

        // The wheel goes to the focused control, so the view takes the focus while the mouse is over it.
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            if (FindForm() == Form.ActiveForm) Focus();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (panning)
            {
                var c = Doc.ViewCenter;
                Doc.SetView(new Point2d(c.X - (e.X - last.X) * UnitsPerPixel, c.Y + (e.Y - last.Y) * UnitsPerPixel), Doc.ViewHeight);
            }
            last = e.Location;
            if (Doc.Editor.JigEntity != null) Host.Move = Format(ToWorld(e.Location));
        }

        // A left click that did not pan answers the waiting prompt with its point.
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            panning = false;
            if (e.Button == MouseButtons.Left && Math.Abs(e.X - down.X) + Math.Abs(e.Y - down.Y) < 4 && Host.Waiting > 0)
                Host.Submit(Format(ToWorld(e.Location)));
        }

        // Zooms by 1.25 a notch, keeping the point under the cursor in place.
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            double f = e.Delta > 0 ? 1 / 1.25 : 1.25;
            var p = ToWorld(e.Location);
            var c = Doc.ViewCenter;
            Doc.SetView(new Point2d(p.X + (c.X - p.X) * f, p.Y + (c.Y - p.Y) * f), Doc.ViewHeight * f);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (Doc != null) Doc.SetView(Doc.ViewCenter, Doc.ViewHeight);
        }
    }
}
