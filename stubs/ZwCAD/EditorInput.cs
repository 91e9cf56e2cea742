// A stand-in of ZWCAD's ZwSoft.ZwCAD.EditorInput for the G-Irudia plug-in: the editor, its prompts (answered on the
// host's command line or by clicks in the drawing view), temporary vectors and the entity jig.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.EditorInput
{
    public enum PromptStatus { OK, None, Keyword, Cancel }

    public class PromptResult
    {
        internal PromptResult(PromptStatus status, string text = "") { Status = status; StringResult = text; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
    }

    public class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, Point3d value, string text = "") : base(status, text) { Value = value; }
        public Point3d Value { get; }

        // "x,y" or "x,y,z" is a point, an empty line Enter, Esc a cancel, other text a keyword
        // (completed from the keywords it begins).
        internal static PromptPointResult Parse(string line, string keywords)
        {
            if (line == Host.Esc) return new PromptPointResult(PromptStatus.Cancel, default(Point3d));
            if (line.Trim() == "") return new PromptPointResult(PromptStatus.None, default(Point3d));
            var p = line.Split(',');
            var v = new double[3];
            if (p.Length >= 2 && p.Length <= 3 && p.Select((s, i) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])).All(ok => ok))
                return new PromptPointResult(PromptStatus.OK, new Point3d(v[0], v[1], v[2]));
            var word = line.Trim();
            var kw = (keywords ?? "").Split(' ').FirstOrDefault(k => k != "" && k.StartsWith(word, StringComparison.OrdinalIgnoreCase));
            return new PromptPointResult(PromptStatus.Keyword, default(Point3d), kw ?? word);
        }
    }

    public class PromptPointOptions
    {
        public PromptPointOptions(string message) { Message = message; }
        public string Message { get; set; }
    }

    [Flags]
    public enum UserInputControls
    {
        NullResponseAccepted = 1, NoNegativeResponseAccepted = 2, Accept3dCoordinates = 4,
        GovernedByOrthoMode = 8, AnyBlankTerminatesInput = 16
    }

    public class JigPromptPointOptions
    {
        internal string Keywords;
        public string Message { get; set; }
        public UserInputControls UserInputControls { get; set; }
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            Keywords = globalKeywords;
        }
    }

    public enum SamplerStatus { OK, NoChange, Cancel }

    // Samples follow the mouse over the drawing view; the first typed answer, click, Enter or Esc ends the drag.
    public class JigPrompts
    {
        internal PromptPointResult Final;
        bool prompted;
        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            var line = Host.Next(prompted ? null : options.Message, true);
            prompted = true;
            if (line.StartsWith(Host.MoveMark)) return PromptPointResult.Parse(line.Substring(1), null);
            return Final = PromptPointResult.Parse(line, options.Keywords);
        }
    }

    public abstract class EntityJig
    {
        protected EntityJig(Entity entity) { Entity = entity; }
        protected internal Entity Entity { get; }
        protected internal abstract SamplerStatus Sampler(JigPrompts prompts);
        protected internal abstract bool Update();
    }

    // The UCS as the plug-in names it.
    public struct CoordinateSystem
    {
        readonly Matrix3d matrix;
        CoordinateSystem(Matrix3d m) { matrix = m; }
        public static implicit operator CoordinateSystem(Matrix3d m) => new CoordinateSystem(m);
        public static implicit operator Matrix3d(CoordinateSystem c) => c.matrix;
    }

    public class PointMonitorEventArgs : EventArgs { }
    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);

    public class Editor
    {
        internal readonly List<(Point3d From, Point3d To, int Color)> Vectors = new List<(Point3d, Point3d, int)>();
        internal Entity JigEntity;
        internal Editor(Document doc) { Document = doc; }

        public Document Document { get; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;
        public ObjectId CurrentViewportObjectId => Document.Database.Vport.ObjectId;

        public void WriteMessage(string message) => Host.Write(message);
        public void SwitchToModelSpace() => Application.SetSystemVariable("CVPORT", 2);
        public void UpdateScreen() => Host.Redraw();

        public PromptPointResult GetPoint(PromptPointOptions options) => PromptPointResult.Parse(Host.Next(options.Message, false), null);

        // Temporary graphics: shown until the view next changes.
        public void DrawVector(Point3d from, Point3d to, int color, bool drawHighlighted)
        {
            Vectors.Add((from, to, color));
            Host.Redraw();
        }

        public PromptResult Drag(EntityJig jig)
        {
            var prompts = new JigPrompts();
            JigEntity = jig.Entity;
            try
            {
                while (true)
                {
                    var status = jig.Sampler(prompts);
                    if (status == SamplerStatus.OK) jig.Update();
                    Host.Redraw();
                    if (prompts.Final != null) return prompts.Final;
                    if (status == SamplerStatus.Cancel) return new PromptResult(PromptStatus.Cancel);
                }
            }
            finally
            {
                JigEntity = null;
                Host.Redraw();
            }
        }

        // Shows the whole window asked for: the height grows when the window is wider than the screen.
        public void SetCurrentView(ViewTableRecord view)
        {
            var screen = Document.ScreenSize;
            Document.SetView(view.CenterPoint, Math.Max(view.Height, view.Width * screen.Height / screen.Width));
        }
    }
}
