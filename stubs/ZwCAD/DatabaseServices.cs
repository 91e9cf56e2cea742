// A stand-in of ZWCAD's ZwSoft.ZwCAD.DatabaseServices for the G-Irudia plug-in: an in-memory drawing database with
// transactions (abort on dispose undoes), model space, dictionaries, raster images, polylines and the draw order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    public enum OpenMode { ForRead, ForWrite }

    // An id is the object it names; Null names none.
    public struct ObjectId
    {
        internal ObjectId(DBObject o) { Object = o; }
        internal DBObject Object { get; }
        public bool IsNull => Object == null;
        public static ObjectId Null => default(ObjectId);
        public static bool operator ==(ObjectId a, ObjectId b) => a.Object == b.Object;
        public static bool operator !=(ObjectId a, ObjectId b) => a.Object != b.Object;
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => Object?.GetHashCode() ?? 0;
    }

    public class ObjectIdCollection : IEnumerable
    {
        internal readonly List<ObjectId> Items = new List<ObjectId>();
        public void Add(ObjectId id) => Items.Add(id);
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class DBObject : IDisposable
    {
        internal Database Db;
        public ObjectId ObjectId => Db == null ? ObjectId.Null : new ObjectId(this);
        public bool IsErased { get; private set; }
        /// <summary>
        /// Open modes are not kept in this stub: UpgradeOpen and DowngradeOpen do nothing and
        /// GetObject ignores its mode, so changing an object opened ForRead goes through, whereas
        /// ZWCAD throws eNotOpenForWrite.
        /// </summary>
        public void UpgradeOpen() { }
        public void DowngradeOpen() { }
        public void Erase()
        {
            IsErased = true;
            Db?.Record(() => IsErased = false);
        }
        public void Dispose() { }
    }

    public class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
        /// <summary>
        /// Only the layer is set here, whereas ZWCAD takes the layer, color, linetype and the other
        /// defaults from the database's current settings.
        /// </summary>
        public void SetDatabaseDefaults() => Layer = "0";
    }

    public class Database
    {
        internal const string ImageDict = "ACAD_IMAGE_DICT", ImageVars = "ACAD_IMAGE_VARS";
        internal readonly Document Doc;
        internal readonly DBDictionary Nod = new DBDictionary();
        internal readonly BlockTable Blocks = new BlockTable();
        internal readonly BlockTableRecord Model = new BlockTableRecord();
        internal readonly Viewport Vport = new Viewport();

        internal Database(Document doc)
        {
            Doc = doc;
            TransactionManager = new TransactionManager(this);
            foreach (var o in new DBObject[] { Nod, Blocks, Model, Model.Order, Vport }) o.Db = this;
            Blocks.Records[BlockTableRecord.ModelSpace] = Model.ObjectId;
        }

        public ObjectId BlockTableId => Blocks.ObjectId;
        public ObjectId NamedObjectsDictionaryId => Nod.ObjectId;
        public ObjectId PaperSpaceVportId => Vport.ObjectId;
        public TransactionManager TransactionManager { get; }
        internal void Record(Action undo) => TransactionManager.Record(undo);

        // Once erasing image definitions is final, their images and the image entities showing them are dropped.
        internal void Purge()
        {
            foreach (var img in Model.Entities.OfType<RasterImage>().Where(i => i.ImageDefId.Object is RasterImageDef d && d.IsErased).ToList())
            {
                ((RasterImageDef)img.ImageDefId.Object).Image?.Dispose();
                Model.Entities.Remove(img);
            }
        }

        internal FrameSetting ImageFrame =>
            Nod.Contains(ImageVars) ? ((RasterVariables)Nod.GetAt(ImageVars).Object).ImageFrame : FrameSetting.ImageFrameAbove;
    }

    public class TransactionManager
    {
        readonly Database db;
        readonly Stack<Transaction> open = new Stack<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction()
        {
            var t = new Transaction(this);
            open.Push(t);
            return t;
        }
        internal void Record(Action undo) { if (open.Count > 0) open.Peek().Undo.Add(undo); }

        // A committed transaction hands its undo list to the one around it; an aborted one undoes its changes.
        internal void End(Transaction t, bool commit)
        {
            if (open.Count > 0 && open.Peek() == t) open.Pop();
            if (commit) { if (open.Count > 0) open.Peek().Undo.AddRange(t.Undo); }
            else for (int i = t.Undo.Count - 1; i >= 0; i--) t.Undo[i]();
            if (commit && open.Count == 0) db.Purge();
            Host.Redraw();
        }
    }

    public class Transaction : IDisposable
    {
        readonly TransactionManager manager;
        internal readonly List<Action> Undo = new List<Action>();
        bool ended;
        internal Transaction(TransactionManager m) { manager = m; }
        /// <summary>
        /// An erased object is returned like any other in this stub, unlike ZWCAD, which throws
        /// eWasErased unless the object is opened with openErased set.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.Object ?? throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
        /// <summary>
        /// This does nothing here, because AppendEntity and SetAt record their own undo, whereas in
        /// ZWCAD this call hands the new object to the transaction.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) { }
        public void Commit() { if (!ended) { ended = true; manager.End(this, true); } }
        public void Dispose() { if (!ended) { ended = true; manager.End(this, false); } }
    }

    public class DBDictionary : DBObject, IEnumerable
    {
        readonly SortedList<string, ObjectId> items = new SortedList<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        public bool Contains(string key) => items.ContainsKey(key);
        public ObjectId GetAt(string key) => items[key];

        // An object already held under the key is erased and replaced.
        public ObjectId SetAt(string key, DBObject value)
        {
            bool had = items.TryGetValue(key, out var old);
            if (had && old.Object != value) old.Object?.Erase();
            value.Db = Db;
            items[key] = value.ObjectId;
            Db?.Record(() => { if (had) items[key] = old; else items.Remove(key); value.Db = null; });
            return value.ObjectId;
        }

        public void Remove(ObjectId id)
        {
            int i = items.IndexOfValue(id);
            string key = items.Keys[i];
            items.RemoveAt(i);
            Db?.Record(() => items[key] = id);
        }

        // Entries are DictionaryEntry(key, ObjectId), read from a copy so the dictionary may change afterwards.
        public IEnumerator GetEnumerator() => items.Select(kv => new DictionaryEntry(kv.Key, kv.Value)).ToList().GetEnumerator();
    }

    public class BlockTable : DBObject
    {
        internal readonly Dictionary<string, ObjectId> Records = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        public ObjectId this[string name] => Records[name];
    }

    public class BlockTableRecord : DBObject
    {
        public const string ModelSpace = "*Model_Space";
        // The entities in draw order, the first drawn first (at the bottom).
        internal readonly List<Entity> Entities = new List<Entity>();
        internal readonly DrawOrderTable Order;
        public BlockTableRecord() { Order = new DrawOrderTable(this); }
        public ObjectId DrawOrderTableId => Order.ObjectId;

        public ObjectId AppendEntity(Entity entity)
        {
            entity.Db = Db;
            Entities.Add(entity);
            Db?.Record(() => { Entities.Remove(entity); entity.Db = null; });
            return entity.ObjectId;
        }
    }

    public class DrawOrderTable : DBObject
    {
        readonly BlockTableRecord owner;
        internal DrawOrderTable(BlockTableRecord owner) { this.owner = owner; }
        public void MoveToBottom(ObjectIdCollection ids)
        {
            var before = owner.Entities.ToList();
            var moved = ids.Items.Select(id => id.Object).OfType<Entity>().ToList();
            owner.Entities.RemoveAll(moved.Contains);
            owner.Entities.InsertRange(0, moved);
            Db?.Record(() => { owner.Entities.Clear(); owner.Entities.AddRange(before); });
        }
    }

    public static class SymbolUtilityServices
    {
        public static ObjectId GetBlockModelSpaceId(Database db) => db.Model.ObjectId;
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase => Application.DocumentManager.MdiActiveDocument?.Database;
    }

    public class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();
        /// <summary>
        /// This is fixed to "Model" in this stub, whereas ZWCAD returns the name of the layout that
        /// is current.
        /// </summary>
        public string CurrentLayout => "Model";
    }

    public enum FrameSetting { ImageFrameOff = 0, ImageFrameAbove = 1, ImageFrameBelow = 2 }

    public class RasterVariables : DBObject
    {
        FrameSetting frame = FrameSetting.ImageFrameAbove;
        public FrameSetting ImageFrame
        {
            get => frame;
            set { var old = frame; frame = value; Db?.Record(() => frame = old); }
        }
    }

    public enum Unit { None, Meter }

    public class RasterImageDef : DBObject
    {
        internal Image Image;
        public string SourceFileName { get; set; }
        public Unit ResolutionUnits { get; set; }

        public static ObjectId GetImageDictionary(Database db) => db.Nod.Contains(Database.ImageDict) ? db.Nod.GetAt(Database.ImageDict) : ObjectId.Null;
        public static ObjectId CreateImageDictionary(Database db) => db.Nod.SetAt(Database.ImageDict, new DBDictionary());

        // The file's base name, numbered when the dictionary already holds it.
        public static string SuggestName(DBDictionary dict, string fileName)
        {
            string name = Path.GetFileNameWithoutExtension(fileName.Replace('\\', '/')), s = name;
            for (int i = 1; dict.Contains(s); i++) s = name + i;
            return s;
        }

        public void Load()
        {
            using (var ms = new MemoryStream(File.ReadAllBytes(SourceFileName)))
            using (var img = Image.FromStream(ms))
                Image = new Bitmap(img);
        }
    }

    [Flags]
    public enum ImageDisplayOptions { Show = 1, Transparent = 8 }

    public class RasterImage : Entity
    {
        public ObjectId ImageDefId { get; set; }
        // Origin at the lower-left corner, Xaxis the width, Yaxis the height.
        public CoordinateSystem3d Orientation { get; set; }
        public ImageDisplayOptions DisplayOptions { get; set; } = ImageDisplayOptions.Show;
        public bool ShowImage
        {
            get => (DisplayOptions & ImageDisplayOptions.Show) != 0;
            set => DisplayOptions = value ? DisplayOptions | ImageDisplayOptions.Show : DisplayOptions & ~ImageDisplayOptions.Show;
        }
        public void AssociateRasterDef(RasterImageDef def) => ImageDefId = def.ObjectId;
    }

    public class Polyline : Entity
    {
        internal readonly List<Point2d> Points = new List<Point2d>();
        readonly List<double> bulges = new List<double>();
        public Vector3d Normal { get; set; } = new Vector3d(0, 0, 1);
        public double Elevation { get; set; }
        public int NumberOfVertices => Points.Count;
        /// <summary>
        /// startWidth and endWidth are ignored here, while ZWCAD keeps both widths for the segment
        /// that starts at the vertex.
        /// </summary>
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            Points.Insert(index, pt);
            bulges.Insert(index, bulge);
        }
        public void RemoveVertexAt(int index) { Points.RemoveAt(index); bulges.RemoveAt(index); }
        public void SetBulgeAt(int index, double bulge) => bulges[index] = bulge;
        public void SetPointAt(int index, Point2d pt) => Points[index] = pt;
        public Point2d GetPoint2dAt(int index) => Points[index];
    }

    public class ViewTableRecord : DBObject
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
    }

    // The model-space viewport: it shows the document's view.
    public class Viewport : Entity
    {
        public Point2d ViewCenter => Db.Doc.ViewCenter;
        public double ViewHeight => Db.Doc.ViewHeight;
    }
}
