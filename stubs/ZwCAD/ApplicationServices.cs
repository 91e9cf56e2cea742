// A stand-in of ZWCAD's ZwSoft.ZwCAD.ApplicationServices for the G-Irudia plug-in: the application (system variables,
// events, dialogs, menu groups), the document with its view, and Host, the CAD program's part that loads the plug-in.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.ApplicationServices
{
    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);

    public class SystemVariableChangedEventArgs : EventArgs
    {
        internal SystemVariableChangedEventArgs(string name) { Name = name; }
        public string Name { get; }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public class CommandEventArgs : EventArgs
    {
        internal CommandEventArgs(string name) { GlobalCommandName = name; }
        public string GlobalCommandName { get; }
    }

    public static class Application
    {
        static readonly Dictionary<string, object> vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["CVPORT"] = (short)2, ["MENUBAR"] = (short)1, ["TRUSTEDPATHS"] = ""
        };

        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        public static Windows.Window MainWindow { get; internal set; }
        /// <summary>
        /// The version is fixed in this stub, while ZWCAD reports the version of the running
        /// program.
        /// </summary>
        public static Version Version { get; } = new Version(24, 0);
        // Used late-bound, as the real one is: Count, Item(i), Load(path).
        public static object MenuGroups { get; } = new MenuGroups();
        public static event EventHandler QuitWillStart;
        public static event SystemVariableChangedEventHandler SystemVariableChanged;

        // VIEWCTR, VIEWSIZE and SCREENSIZE come from the view, IMAGEFRAME from the drawing's ACAD_IMAGE_VARS.
        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "VIEWCTR": return new Point3d(doc.ViewCenter.X, doc.ViewCenter.Y, 0);
                case "VIEWSIZE": return doc.ViewHeight;
                case "SCREENSIZE": return new Point2d(doc.ScreenSize.Width, doc.ScreenSize.Height);
                case "IMAGEFRAME": return (short)doc.Database.ImageFrame;
            }
            return vars.TryGetValue(name, out var v) ? v : null;
        }

        public static void SetSystemVariable(string name, object value)
        {
            if (string.Equals(name, "IMAGEFRAME", StringComparison.OrdinalIgnoreCase))
            {
                var nod = DocumentManager.MdiActiveDocument.Database.Nod;
                if (!nod.Contains(Database.ImageVars)) nod.SetAt(Database.ImageVars, new RasterVariables());
                ((RasterVariables)nod.GetAt(Database.ImageVars).Object).ImageFrame = (FrameSetting)Convert.ToInt32(value);
                Host.Redraw();
            }
            else
            {
                vars.TryGetValue(name, out var old);
                if (old is short) value = Convert.ToInt16(value);
                if (Equals(old, value)) return;
                vars[name] = value;
            }
            SystemVariableChanged?.Invoke(null, new SystemVariableChangedEventArgs(name.ToUpperInvariant()));
        }

        /// <summary>
        /// The form is shown with no owner here, whereas ZWCAD shows a modeless dialog owned by its
        /// main window.
        /// </summary>
        public static void ShowModelessDialog(Form form) => form.Show();

        internal static void RaiseQuitWillStart() => QuitWillStart?.Invoke(null, EventArgs.Empty);
    }

    public class DocumentCollection
    {
        public Document MdiActiveDocument { get; internal set; }
    }

    public class DocumentLock : IDisposable
    {
        /// <summary>
        /// Disposing does nothing here and LockDocument locks nothing, whereas in ZWCAD the
        /// document stays locked until this object is disposed.
        /// </summary>
        public void Dispose() { }
    }

    public class Document
    {
        internal Point2d ViewCenter = new Point2d(210, 148.5);
        internal double ViewHeight = 297;

        internal Document()
        {
            Database = new Database(this);
            Editor = new Editor(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        public TransactionManager TransactionManager => Database.TransactionManager;
        public Hashtable UserData { get; } = new Hashtable();
        public event EventHandler ViewChanged;

        public DocumentLock LockDocument() => new DocumentLock();

        // Esc cancels the prompt waiting for input (and does nothing when none waits, or when an Esc already waits to
        // cancel it); any other text is typed after it.
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            var rest = command.TrimStart(Host.Esc[0]);
            if (rest.Length < command.Length && Host.Waiting > 0 && !Host.Answers.Contains(Host.Esc)) Host.Answers.Enqueue(Host.Esc);
            if (rest.Trim() != "") Host.Input.Enqueue(rest.Trim());
        }

        internal Size ScreenSize
        {
            get
            {
                var s = Host.Window?.View.ClientSize ?? new Size(800, 600);
                return new Size(Math.Max(1, s.Width), Math.Max(1, s.Height));
            }
        }

        // Every change of the view (pan, zoom, resize, SetCurrentView) clears the temporary vectors and raises ViewChanged.
        internal void SetView(Point2d center, double height)
        {
            ViewCenter = center;
            ViewHeight = height;
            Editor.Vectors.Clear();
            Host.Redraw();
            ViewChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
