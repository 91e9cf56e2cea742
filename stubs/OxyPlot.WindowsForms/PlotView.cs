// Stand-in of OxyPlot.WindowsForms.PlotView for the terrain-profile form: a Control that draws
// its PlotModel with System.Drawing, passes mouse input to its Controller and shows the tracker.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace OxyPlot.WindowsForms
{
    /// <summary>
    /// Key presses are not passed to the controller in this stub, unlike OxyPlot's PlotView, which
    /// forwards them from OnKeyDown to the controller's HandleKeyDown.
    /// </summary>
    public class PlotView : Control, IPlotView
    {
        private PlotModel model;
        private IPlotController defaultController;
        private TrackerHitResult tracker;
        private OxyRect? zoomRectangle;

        public PlotView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }

        public Cursor PanCursor { get; set; } = Cursors.Hand;
        public Cursor ZoomHorizontalCursor { get; set; } = Cursors.SizeWE;
        public Cursor ZoomRectangleCursor { get; set; } = Cursors.SizeNWSE;
        public Cursor ZoomVerticalCursor { get; set; } = Cursors.SizeNS;

        public IPlotController Controller { get; set; }

        public PlotModel Model
        {
            get => model;
            set
            {
                if (model == value) return;
                ((IPlotModel)model)?.AttachPlotView(null);
                model = value;
                ((IPlotModel)model)?.AttachPlotView(this);
                InvalidatePlot(true);
            }
        }

        public PlotModel ActualModel => model;
        Model IView.ActualModel => model;
        public IController ActualController => Controller ?? (defaultController ?? (defaultController = new PlotController()));
        public OxyRect ClientArea => new OxyRect(0, 0, ClientSize.Width, ClientSize.Height);

        public void InvalidatePlot(bool updateData)
        {
            if (InvokeRequired) { BeginInvoke(new Action(() => InvalidatePlot(updateData))); return; }
            ((IPlotModel)model)?.Update(updateData);
            Invalidate();
        }

        public void ShowTracker(TrackerHitResult trackerHitResult) { tracker = trackerHitResult; Invalidate(); }
        public void HideTracker() { tracker = null; Invalidate(); }
        public void ShowZoomRectangle(OxyRect rectangle) { zoomRectangle = rectangle; Invalidate(); }
        public void HideZoomRectangle() { zoomRectangle = null; Invalidate(); }
        public void SetClipboardText(string text) => Clipboard.SetText(text);

        public void SetCursorType(CursorType cursorType)
        {
            Cursor = cursorType == CursorType.Pan ? PanCursor
                : cursorType == CursorType.ZoomRectangle ? ZoomRectangleCursor
                : cursorType == CursorType.ZoomHorizontal ? ZoomHorizontalCursor
                : cursorType == CursorType.ZoomVertical ? ZoomVerticalCursor : Cursors.Default;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            g.Clear(model != null && model.Background.IsVisible() ? GraphicsRenderContext.ToColor(model.Background) : BackColor);
            if (model == null) return;
            // An exception thrown while rendering leaves OnPaint here, whereas OxyPlot's PlotView
            // catches it and paints the exception message in red on the control instead.
            var rc = new GraphicsRenderContext(g) { RendersToScreen = true };
            ((IPlotModel)model).Render(rc, ClientArea);
            if (zoomRectangle.HasValue)
            {
                var r = zoomRectangle.Value;
                using (var pen = new Pen(Color.Black) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dot })
                    g.DrawRectangle(pen, (float)r.Left, (float)r.Top, (float)r.Width, (float)r.Height);
            }
            if (tracker != null) DrawTracker(g);
        }

        private void DrawTracker(Graphics g)
        {
            var p = tracker.Position;
            if (string.IsNullOrEmpty(tracker.Text)) return;
            var size = g.MeasureString(tracker.Text, Font);
            // The box sits above right of the point, and flips to stay inside the control.
            float x = (float)p.X + 8, y = (float)p.Y - size.Height - 8;
            if (x + size.Width > ClientSize.Width) x = (float)p.X - size.Width - 8;
            if (y < 0) y = (float)p.Y + 8;
            g.FillRectangle(Brushes.LightYellow, x, y, size.Width, size.Height);
            g.DrawRectangle(Pens.Black, x, y, size.Width, size.Height);
            g.DrawString(tracker.Text, Font, Brushes.Black, x, y);
        }

        private static OxyModifierKeys Modifiers()
        {
            var m = OxyModifierKeys.None;
            if ((ModifierKeys & Keys.Control) != 0) m |= OxyModifierKeys.Control;
            if ((ModifierKeys & Keys.Alt) != 0) m |= OxyModifierKeys.Alt;
            if ((ModifierKeys & Keys.Shift) != 0) m |= OxyModifierKeys.Shift;
            return m;
        }

        private OxyMouseEventArgs Args(int x, int y) =>
            new OxyMouseEventArgs { Position = new ScreenPoint(x, y), ModifierKeys = Modifiers() };

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            var p = PointToClient(MousePosition);
            ActualController.HandleMouseEnter(this, Args(p.X, p.Y));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            var p = PointToClient(MousePosition);
            ActualController.HandleMouseLeave(this, Args(p.X, p.Y));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            ActualController.HandleMouseMove(this, Args(e.X, e.Y));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            Capture = true;
            ActualController.HandleMouseDown(this, new OxyMouseDownEventArgs
            {
                ChangedButton = e.Button == MouseButtons.Left ? OxyMouseButton.Left
                    : e.Button == MouseButtons.Middle ? OxyMouseButton.Middle
                    : e.Button == MouseButtons.Right ? OxyMouseButton.Right : OxyMouseButton.None,
                ClickCount = e.Clicks,
                Position = new ScreenPoint(e.X, e.Y),
                ModifierKeys = Modifiers()
            });
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Capture = false;
            ActualController.HandleMouseUp(this, Args(e.X, e.Y));
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            ActualController.HandleMouseWheel(this, new OxyMouseWheelEventArgs
            {
                Delta = e.Delta, Position = new ScreenPoint(e.X, e.Y), ModifierKeys = Modifiers()
            });
        }
    }
}
