/*
 * Stores one designer's entities in ID-keyed dictionaries for background items, product inserts,
 * wires, rooms and blocks, plus a rebuilt cache of per-product symbol blocks. Factory methods take
 * a fresh ID from the ID manager and pass each new entity to AddToManager, which picks its
 * dictionary and may swap in the active layer. Product inserts get their symbol from block
 * definitions built from the project product list and reshaped by the sensor pattern manager.
 * Their Label, Tag, PID and Catalog attributes follow the display flags. A protobuf-net model
 * fixes the saved layout, and an after-load hook reseeds IDs and prunes broken blocks.
 */
using System;
using System.Collections.Generic;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using System.Threading.Tasks;
using System.Linq;
using System.Drawing;
using System.Collections;
using System.Collections.Concurrent;
using System.IO;
using ProtoBuf;
using ProtoBuf.Meta;
using IXRARIX.Project;
using IXRARIX.Common;
using Point = IXRARIX.BaseDesigner.Drawing.Point;
using Rectangle = IXRARIX.BaseDesigner.Drawing.Rectangle;

namespace IXRARIX.BaseDesigner.EntityManager
{
    /// <summary>
    /// Lookups such as GetEntity and RemoveEntity assume an ID sits in at most one bucket. They
    /// test the buckets in a fixed order and act on the first hit. New IDs come from the single
    /// IdentityManager, which is reseeded from the highest stored key after loading, after
    /// SetEntities and on ResetMaxID, so fresh IDs start above what is already stored.
    /// </summary>
    public class EntityManager
    {
        /// <summary>
        /// Also holds the per-product base symbols (registered through AddBaseSymbol, read through
        /// GetProductBlockDef) that room membership tests and label placement measure against.
        /// </summary>
        public SensorPatternManager2 SensorPatternMgr;   //used to track how sesnors and room related items are grouped and drawn
        /// <summary>
        /// Not part of the serialized model. It is set only by the first constructor or by
        /// SetProductManager, so every product lookup here depends on one of those having run.
        /// </summary>
        private ProductManager ProjectProducts;          //used to related the products that currently exist in the project to the product in existence
        /// <summary>
        /// Not serialized. OnDeserialized, SetEntities and ResetMaxID replace it with a manager
        /// seeded from GetHighestID, so IDs handed out afterwards do not collide with stored keys.
        /// </summary>
        private IDManager IdentityManager;               //auto increment id tracking for project
        /// <summary>
        /// Its ActiveLayer overrides the layer requested in AddToManager whenever that active layer
        /// is not a system layer.
        /// </summary>
        public LayerManager Layers;                      //manages the set of layers that exist in the project
        public RoomManager RoomLabels;                   //manages the room info and room names
        /// <summary>
        /// Passed with an insert's ID to the project's display ID manager to obtain the PID text.
        /// It is not among the serialized members.
        /// </summary>
        public int ParentDesignerID { get; set; }
        /// <summary>
        /// Keyed by entity ID. BlockInserts placed by AddBlockLocation and free text also live
        /// here, and GetBlockLookup and RefreshNonProductBlocks scan it for inserts.
        /// </summary>
        private Dictionary<int, Entity> background;         //entities like lines, text, arcs and such
        /// <summary>
        /// Keyed by the insert's own ID, not by its ProductID; many inserts of one product share a
        /// ProductID.
        /// </summary>
        private Dictionary<int, ProductInsert> products;    //product information of what should be placed at what location and configuration
        /// <summary>
        /// Keyed by entity ID. CreateSpline and its variants always file here, whatever
        /// ConnectionID the spline carries.
        /// </summary>
        private Dictionary<int, Entity> wires;              //connections between products
        private Dictionary<int, Room> rooms;                //rooms larger areas/defined regions
        private Dictionary<int, BlockDefinition> blocks;    //block definitions of interchangable entities for the project (hidden away until requested)

        /// <summary>
        /// Not written by the serializer. CreateProductBlock adds to it, and RefreshProductBlocks
        /// clears it and fills it again from the current inserts.
        /// </summary>
        internal Dictionary<int, BlockDefinition> productBlocks;//block definitions of individualized block definitions based on the product they represent

        /// <summary>
        /// Raised by TrackAdd while tracking is on and lowered again by GetChanges.
        /// </summary>
        public bool updateAvailable = false;   //syncronization flag
        private bool updateTracking = false;   //syncronization flag
        /// <summary>
        /// Filled by TrackAdd only while ChangeTracking is true, and drained by GetChanges.
        /// </summary>
        private List<Entity> Added;            //syncronization list
        private List<Entity> Removed;          //syncronization list

        public bool ShowProductTags { get; set; } = true;
        /// <summary>
        /// Checked before a Label attribute is added in AddProductLocation, RefreshProductBlocks
        /// and the refresh-flag passes, which also set the Label attribute's visibility from it.
        /// </summary>
        public bool ShowProductLabels { get; set; }
        /// <summary>
        /// Text height given to each attribute these methods create. CheckProductsForRefreshFlag
        /// reapplies it to every attribute of a flagged insert.
        /// </summary>
        public float ProductLabelHeight { get; set; }
        /// <summary>
        /// Drives the visibility of any attribute labelled Zone during the refresh-flag passes.
        /// </summary>
        public bool ShowProductZoneLabels { get; set; }
        /// <summary>
        /// Existing Catalog attributes take this visibility. A missing Catalog attribute is only
        /// created while it is true.
        /// </summary>
        public bool ShowProductCatalog { get; set; }
        /// <summary>
        /// Same rule as the catalog flag but for the PID attribute. It is not among the serialized
        /// members.
        /// </summary>
        public bool ShowPID { get; set; }
        /// <summary>
        /// Selects which symbol variation CreateProductBlock asks the product manager for. A
        /// wipeout is only added for the Plan variation.
        /// </summary>
        public ProductManager.SymbolVariation SymbolType { get; set; }

        #region Entity Mgr support methods

        /// <summary>
        /// Wires the product manager in directly. SetProductManager does the same for instances
        /// built without one.
        /// </summary>
        public EntityManager(ProductManager productMgr)
        {
            this.background = new Dictionary<int, Entity>();
            this.products = new Dictionary<int, ProductInsert>();
            this.wires = new Dictionary<int, Entity>();
            this.rooms = new Dictionary<int, Room>();
            this.blocks = new Dictionary<int, BlockDefinition>();
            this.productBlocks = new Dictionary<int, BlockDefinition>();
            // Both constructors seed with the same value. Loading and SetEntities later reseed
            // from the stored keys.
            this.IdentityManager = new IDManager(999);
            this.Layers = new LayerManager();
            this.ProjectProducts = productMgr; 
            this.Added = new List<Entity>();   
            this.Removed = new List<Entity>();
            this.ProductLabelHeight = 0.66f;
            this.ShowProductLabels = true;
            this.SymbolType = ProductManager.SymbolVariation.Plan;
            // Receives this instance, so pattern lookups later read these same dictionaries.
            SensorPatternMgr = new SensorPatternManager2(this, productMgr);
            RoomLabels = new RoomManager(this);
        }

        /// <summary>
        /// Leaves ProjectProducts and SensorPatternMgr unset. AddProductLocation, the refresh
        /// passes and label updates all dereference them, so SetProductManager has to run first.
        /// </summary>
        public EntityManager()
        {
            this.background = new Dictionary<int, Entity>();
            this.products = new Dictionary<int, ProductInsert>();
            this.wires = new Dictionary<int, Entity>();
            this.rooms = new Dictionary<int, Room>();
            this.blocks = new Dictionary<int, BlockDefinition>();
            this.productBlocks = new Dictionary<int, BlockDefinition>();
            this.Added = new List<Entity>();
            this.Removed = new List<Entity>();
            this.ProductLabelHeight = 0.66f;
            this.ShowProductLabels = true;
            this.SymbolType = ProductManager.SymbolVariation.Plan;
            IdentityManager = new IDManager(999);
            Layers = new LayerManager();
            RoomLabels = new RoomManager(this);
        }

        #endregion

        #region Object Override

        /// <summary>
        /// External reconstruction update function
        /// </summary>
        private void OnDeserialized()
        {
            // Registered as the after-deserialize callback in MetaInfoVersion1. The ID manager is
            // not saved, so it is reseeded from the largest key in any bucket before anything is
            // created. Rooms are then stripped of repeated vertices, and block inserts or
            // definitions without a usable symbol are removed.
            IdentityManager = new IDManager(GetHighestID());
            CleanUpRoomlines();
            RemoveNullBlocks();
        }

        public void ResetMaxID()
        {
            // Call after entities were inserted directly under their own IDs, so the next
            // generated ID is based on the highest key now stored.
            IdentityManager = new IDManager(GetHighestID());
        }

        #endregion

        #region Cloning

        /// <summary>
        /// Deep-copies each entity under a fresh ID. A copy goes into the bucket its source
        /// occupied only if it has the matching type, and otherwise into background. Connected
        /// splines, polylines and text (ConnectionID &gt; 0) are not kept, so the result can be
        /// shorter than source, and each dropped copy still uses up an ID. Example: a room, a
        /// spline with ConnectionID 5 and a plain line give two copies: a room filed under rooms
        /// and a line under background.
        /// </summary>
        public Entity[] CopyEnts(Entity[] source)
        {
            List<Entity> targetEnts = new List<Entity>();
            for (int x = 0; x < source.Length; x++)
            {
                Entity temp = source[x].DeepCopy();
                temp.ID = IdentityManager.GetNewID();
                bool skip = false;
                //remove the connectionID from splines
                if (temp is Spline)
                {
                    if (((Spline)temp).ConnectionID > 0)
                    {
                        skip = true;
                    }
                }
                else if (temp is Polyline)
                {
                    if (((Polyline)temp).ConnectionID > 0)
                    {
                        skip = true;
                    }
                }
                else if (temp is Text)
                {
                    Text txt = (Text)temp;
                    if (txt.ConnectionID > 0)
                    {
                        txt.ConnectionID = -1;
                        skip = true;
                    }
                }
                // Bucket membership is tested with the source's ID, because the copy already
                // carries its new one.
                if (!skip)
                {
                    targetEnts.Add(temp);
                    //get the correct container to place our entity
                    if (rooms.ContainsKey(source[x].ID) && temp is Room)
                    { AddToManager(temp.Layer, temp, Bucket.Rooms); }
                    else if (wires.ContainsKey(source[x].ID) && temp is IConnectable)
                    { AddToManager(temp.Layer, temp, Bucket.Wires); }
                    else if (products.ContainsKey(source[x].ID) && temp is ProductInsert)
                    { AddToManager(temp.Layer, temp, Bucket.Products); }
                    else if (blocks.ContainsKey(source[x].ID) && temp is BlockDefinition)
                    {
                        AddToManager(temp.Layer, temp, Bucket.Blocks);
                    }
                    else
                    {
                        AddToManager(temp.Layer, temp, Bucket.Background);
                    }
                }
            }
            return targetEnts.ToArray();
        }

        /// <summary>
        /// Keeps every entity, unlike CopyEnts. Connected splines, polylines and text are copied
        /// with ConnectionID set to -1, so the copy is no longer grouped with the original wire
        /// ends. The result maps each source entity to its copy, so callers can remap references.
        /// Buckets follow source membership only, with no type check, and anything not found goes
        /// to background.
        /// </summary>
        public Dictionary<Entity, Entity> CopyEntsToDictionary(IList<Entity> source)
        {
            Dictionary<Entity, Entity> copies = new Dictionary<Entity, Entity>();
            for (int x = 0; x < source.Count; x++)
            {
                Entity temp = source[x].DeepCopy();
                temp.ID = IdentityManager.GetNewID();
                copies[source[x]] = temp; //check for copy method for trimmed connections
                //remove the connectionID from splines
                if (temp is Spline)
                {
                    Spline one = (Spline)temp;
                    if (one.ConnectionID > 0)
                    {
                        one.ConnectionID = -1;
                    }
                    copies[source[x]] = one;
                }
                else if (temp is Polyline)
                {
                    Polyline poly = (Polyline)temp;
                    if (poly.ConnectionID > 0)
                    {
                        poly.ConnectionID = -1;
                    }
                    copies[source[x]] = poly;
                }
                else if (temp is Text)
                {
                    Text txt = (Text)temp;
                    if (txt.ConnectionID > 0)
                    {
                        //allow for copy of Connection wire text but strip out ConnectionID
                        txt.ConnectionID = -1;
                        copies[source[x]] = txt;
                    }
                }
                //get the correct container to place our entity
                if (rooms.ContainsKey(source[x].ID))
                { AddToManager(temp.Layer, copies[source[x]], Bucket.Rooms); }
                else if (wires.ContainsKey(source[x].ID))
                { AddToManager(temp.Layer, copies[source[x]], Bucket.Wires); }
                else if (products.ContainsKey(source[x].ID))
                { AddToManager(temp.Layer, copies[source[x]], Bucket.Products); }
                else if (blocks.ContainsKey(source[x].ID))
                { AddToManager(temp.Layer, copies[source[x]], Bucket.Blocks); }
                else { AddToManager(temp.Layer, copies[source[x]], Bucket.Background); }
            }
            return copies;
        }

        public int ChangeEntityID(Entity source)
        {
            // Returns the new ID and writes it into source. A stored entity is not rekeyed, so its
            // dictionary key keeps the old ID.
            return (source.ID = IdentityManager.GetNewID());
        }

        //move to different space, don't care about runnin in a thread.
        public void FlattenEnts(IList<Entity> ents)
        {
            // Sets Z to 0 in place. Polylines, and rooms as a Polyline subtype, zero each vertex.
            // Block definitions recurse into their symbol. Splines zero the combined knot and
            // control array, not Knots or ControlPoints. Other shapes such as rectangles, arcs,
            // text and inserts only zero their basepoint, and points zero their location. Entities
            // of any other type are left as they are.
            foreach (Entity en in ents)
            {
                if (en is Polyline)
                {
                    Polyline pl = (Polyline)en;
                    for (int v = 0; v < pl.Vertices.Length; v++)
                    {
                        pl.Vertices[v].Z = 0;
                    }
                }
                else if (en is Shape)
                {
                    if (en is BlockDefinition)
                    {
                        BlockDefinition bd = (BlockDefinition)en;
                        FlattenEnts(bd.Symbol);
                    }
                    else if (en is Spline)
                    {
                        Spline spl = (Spline)en;
                        for (int v = 0; v < spl.CombinedKnotsCps.Length; v++)
                        {
                            spl.CombinedKnotsCps[v].Z = 0;
                        }
                    }
                    else
                    {
                        Shape shape = (Shape)en;
                        shape.Basepoint = new Vector3(shape.Basepoint.X, shape.Basepoint.Y, 0);
                    }
                }
                else if (en is Point)
                {
                    Point pt = (Point)en;
                    pt.Location = new Vector3(pt.Location.X, pt.Location.Y, 0);
                }
            }
        }

        #endregion

        #region Generator Methods

        /// <summary>
        /// Insert general functions to the Entity Manager that automatically place the new element in the list they represent.
        /// </summary>

        //Placed into general list 
        public Polyline CreateLine(Vector3[] vertices, Color? c = null, LineStyle? ls = null, int layerID = 0)  //0
        {
            // Each background factory follows one pattern: new ID, layer, color defaulting to
            // black, a default solid LineStyle when none is given, then AddToManager.
            Polyline line = new Polyline(IdentityManager.GetNewID(), vertices);
            line.Layer = layerID;
            line.Color = c ?? Color.Black;
            line.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            // The layer set above is overwritten here when a non-system layer is active, so
            // line.Layer can differ from layerID.
            AddToManager(layerID, line, Bucket.Background);
            return line;
        }

        public Point CreatePoint(Vector3 location, Point.PointStyle style, Color? c = null, int layerID = 0)  //0
        {
            // Style is required here rather than defaulted, since points have no LineStyle.
            Point pt = new Point(location, IdentityManager.GetNewID());
            pt.Layer = layerID;
            pt.Color = c ?? Color.Black;
            pt.Style = style;
            AddToManager(layerID, pt, Bucket.Background);
            return pt;
        }

        public Arrow CreateArrow(Vector3 location, Vector3 direction, Color? c = null, int layerID = 0)  //0
        {
            // Size is always 1 on creation. Location and direction go straight to the Arrow
            // constructor.
            Arrow arr = new Arrow(IdentityManager.GetNewID(), location, direction);
            arr.Layer = layerID;
            arr.Size = 1;
            arr.Color = c ?? Color.Black;
            AddToManager(layerID, arr, Bucket.Background);
            return arr;
        }

        public Arc CreateArc(Vector3 center, double radius, double startAngle, double endAngle, Color? c = null, LineStyle? ls = null, int layerID = 0)  //0
        {
            // Angles and radius are stored as given. AddWipeOut later counts an arc as a full
            // circle only when EndAngle minus StartAngle is exactly 360.
            Arc arc = new Arc(IdentityManager.GetNewID());
            arc.Basepoint = center;
            arc.StartAngle = startAngle;
            arc.EndAngle = endAngle;
            arc.Radius = radius;
            arc.Layer = layerID;
            arc.Color = c ?? Color.Black;
            arc.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            AddToManager(layerID, arc, Bucket.Background);
            return arc;
        }

        public Polyline CreatePolygon(Vector3[] vertices, Color? c = null, LineStyle? ls = null, int layerID = 0) //0
        {
            // Closes the outline by repeating the first vertex. Example: four corners become five
            // vertices, the fifth equal to the first.
            int size = vertices.Length + 1;
            // Array.Resize allocates a new array and rebinds only this local reference, so the
            // caller's array keeps its original length.
            Array.Resize(ref vertices, size);                
            vertices[size - 1] = vertices[0];
            Polyline line = new Polyline(IdentityManager.GetNewID(), vertices);
            line.Layer = layerID;
            line.Color = c ?? Color.Black;
            line.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            AddToManager(layerID, line, Bucket.Background);
            return line;
        }

        public Rectangle CreateRectangle(Vector3 center, double width, double length, Color? c = null, LineStyle? ls = null, int layerID = 0) //0
        {
            // The center becomes the rectangle's Basepoint, with Width and Length as its two
            // extents.
            Rectangle rect = new Rectangle(IdentityManager.GetNewID());
            rect.Basepoint = center;
            rect.Width = width;
            rect.Length = length;
            rect.Layer = layerID;
            rect.Color = c ?? Color.Black;
            rect.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            AddToManager(layerID, rect, Bucket.Background);
            return rect;
        }

        public ImageFrame CreateImageFrame(Vector3 center, double width, double length, string filename, int layerID = 0) //0
        {
            // The file path is stored as given. CopyEntityManager later copies the file and
            // repoints Filename when a manager is duplicated.
            ImageFrame image = new ImageFrame(IdentityManager.GetNewID());
            image.Basepoint = center;
            image.Filename = filename;
            image.Width = width;
            image.Length = length;
            image.Layer = layerID;
            AddToManager(layerID, image, Bucket.Background);
            return image;
        }

        /// <summary>
        /// Create a unique name for a new room following the normal convention 
        /// ( a non-negative integer appended to 'Room ' - 'Room 1')
        /// </summary>
        /// <returns></returns>
        public string NextDefaultRoomName()
        {
            // Takes the largest integer StringHelper.IntFromDirtyString finds in any room label
            // and adds one. If it reads 2 and 7 from two labels the result is "Room 8"; with no
            // rooms it is "Room 1".
            List<Room> rooms = GetRooms();
            int bestnum = 0;
            foreach(Room r in rooms)
            {
                int num = StringHelper.IntFromDirtyString(r.Label);
                if(num>bestnum) { bestnum = num; }
            }
            return "Room " + (bestnum + 1);
        }

        public Room CreateRoom(Vector3[] verticies, string name, Color? c = null, LineStyle? ls = null) //2
        {
            // The room always requests the Rooms system layer and is marked closed. AddToManager
            // still replaces that layer when a user layer is active.
            Room rm = new Room(IdentityManager.GetNewID(), name, verticies);
            rm.Layer = (int)LayerManager.SystemLayers.Rooms;
            rm.Color = c ?? Color.Black;
            rm.Closed = true;
            AddToManager(rm.Layer, rm, Bucket.Rooms);
            return rm;
        }

        public Spline CreateSpline(Vector3[] v, Color? c = null, LineStyle? ls = null, int layerID = 0) //3
        {
            // Filed under wires even without a ConnectionID. The combined array is built from the
            // knots alone because no control points are set.
            Spline _spline = new Spline(IdentityManager.GetNewID());
            _spline.Knots = v;
            _spline.Layer = layerID;
            _spline.Color = c ?? Color.Black;
            _spline.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            _spline.CreateCombinedKnotsCps();
            AddToManager(layerID, _spline, Bucket.Wires);
            return _spline;
        }

        public Spline CreateSpline(Vector3[] v, Vector3[] cps, Color? c = null, LineStyle? ls = null, int layerID = 0)//3
        {
            // Same as the knots-only overload but with explicit control points, which
            // CreateCombinedKnotsCps merges with the knots.
            Spline _spline = new Spline(IdentityManager.GetNewID());
            _spline.Knots = v;
            _spline.ControlPoints = cps;
            _spline.Layer = layerID;
            _spline.Color = c ?? Color.Black;
            _spline.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            _spline.CreateCombinedKnotsCps();
            AddToManager(layerID, _spline, Bucket.Wires);
            return _spline;
        }

        public Spline CreateSplinePtsAndCps(Vector3[] combined, Color? c = null, LineStyle? ls = null, int layerID = 0) //1
        {
            // The caller supplies an already merged knot and control sequence, so
            // CreateCombinedKnotsCps is not called here.
            Spline _spline = new Spline(IdentityManager.GetNewID(), combined);
            _spline.Layer = layerID;
            _spline.Color = c ?? Color.Black;
            _spline.Style = ls ?? new LineStyle(1, LineStyle.openGLStyles.SOLID);
            AddToManager(layerID, _spline, Bucket.Wires);
            return _spline;
        }

        public Spline CreateSplineWire(Vector3 start, Vector3 end, bool dynamicHeight, double curveHeight,
            Color? lineColor = null, LineStyle? lineStyle = null, int wireLayer = (int)LayerManager.SystemLayers.Connections)
        {
            // A wire always starts as a two-knot spline whose control points come from
            // Spline.CPsForWireArc, using the same dynamicHeight and curveHeight rule that
            // WireReset applies later.
            return CreateSpline(new Vector3[] { start, end },
                Spline.CPsForWireArc(start, end, dynamicHeight, curveHeight),
                lineColor, lineStyle, wireLayer);
        }

        public void WireReset(ref Spline wire, Vector3 start, Vector3 end, bool dynamicHeight, double curveHeight)
        {
            // Two-knot wires are rebuilt fully with fresh arc control points. Wires with more
            // knots keep their inner knots, get new end knots and lose all control points.
            if (wire.Knots.Count() == 2)
            {
                wire.Knots = new Vector3[] { start, end };
                wire.ControlPoints = Spline.CPsForWireArc(start, end, dynamicHeight, curveHeight);
                wire.CreateCombinedKnotsCps();
            }
            else
            {   //leave the controlpoints empty
                wire.ControlPoints = new Vector3[] { };
                wire.Knots[0] = start;
                wire.Knots[wire.Knots.Count() - 1] = end;
                wire.CreateCombinedKnotsCps();
            }
            // Endpoints may carry a Z from the caller, so the combined array is flattened after it
            // is rebuilt.
            for (int i = 0; i < wire.CombinedKnotsCps.Length; i++)
            {
                wire.CombinedKnotsCps[i].Z = 0;
            }
        }
        public void WireBridgeReset(ref Spline wire, Vector3 start, Vector3 end)
        {
            // Gives a fixed two-control-point curve: the first control point sits 3 units from
            // start along X, the second 3 units from end along Y.
            Vector3 down = new Vector3(0.0,1.0,0.0);
            Vector3 side = new Vector3(1.0,0.0,0.0);
            int defaultOffset = 3;
            start.Z = 0;
            end.Z = 0;

            // Example: start (10,0) and end (0,5). start.X > end.X sets xsign to -1, so the first
            // control point is (7,0,0). start.Y < end.Y sets ysign to -1, so the second is
            // (0,2,0).
            int xsign = 1; // uses a border that starts heading outside the squiggle
            int ysign = 1;
            if(start.X > end.X) { xsign = -1; }
            if(start.Y < end.Y) { ysign = -1; }
            wire.Knots = new Vector3[] { start, end };
            wire.ControlPoints = new Vector3[] { start + side * xsign * defaultOffset, end + down * ysign * defaultOffset };
            wire.CreateCombinedKnotsCps();
            for (int i = 0; i < wire.CombinedKnotsCps.Length; i++)
            {
                wire.CombinedKnotsCps[i].Z = 0;
            }
        }

        /// <summary>
        /// Text contains anything that would not be wise to try and fit to a larger object or stretch around, it's mostly one line of words.
        /// This is where we place those one liners.
        /// </summary>
        /// <param name="basepoint">Center marker for text location</param>
        /// <param name="content">Words that should appear in the produced document</param>
        /// <param name="c">Color of text words</param>
        /// <param name="ls">Outline (if drawn) or Color around words - primarily custom for lines conecting words</param>
        /// <param name="layerID">Layer classification for text</param>
        /// <returns></returns>
        public Text CreateText(Vector3 basepoint, string content, Color? c = null, LineStyle? ls = null, int layerID = 0
            , Bucket bucket = Bucket.Background) //0
        {
            // Color is applied only when given. Layer is set to 0, but AddToManager then assigns
            // layerID or the active layer, and the bucket decides which dictionary holds the text.
            Text newText = new Text(IdentityManager.GetNewID());
            newText.Basepoint = basepoint;
            newText.Content = content;
            if (c != null)
            { newText.Color = (Color)c; }
            newText.Layer = 0;
            AddToManager(layerID, newText, bucket);
            return newText;
        }

        /// <summary>
        /// Text contains anything that would not be wise to try and fit to a larger object or stretch around, it's mostly one line of words.
        /// This is where we place those one liners.
        /// </summary>
        /// <param name="basepoint">Center marker for text location</param>
        /// <param name="content">Words that should appear in the produced document</param>
        /// <param name="c">Color of text words</param>
        /// <param name="textHeight">height of the text</param>
        /// <param name="layerID">Layer classification for text</param>
        /// <returns></returns>
        public Text CreateText(Vector3 basepoint, string content, Color c, float textHeight, Text.HAlign hAlign, Text.VAlign vAlign, 
             int layerID = 0, Bucket bucket = Bucket.Background) //0
        {
            // A zero or negative height would make an invalid Font, so it falls back to 1.
            if (textHeight <= 0) { textHeight = 1; }
            Text newText = new Text(IdentityManager.GetNewID());
            newText.Basepoint = basepoint;
            newText.Content = content;
            newText.HorizontalAlignment = hAlign;
            newText.VerticalAlignment = vAlign;
            newText.Color = c;
            newText.Font = new Font("Arial",textHeight);
            newText.Layer = 0;
            AddToManager(layerID, newText, bucket);
            return newText;
        }

        /// <summary>
        /// Text contains anything that would not be wise to try and fit to a larger object or stretch around, it's mostly one line of words.
        /// This is where we place those one liners.
        /// </summary>
        /// <param name="basepoint">Center marker for text location</param>
        /// <param name="content">Words that should appear in the produced document</param>
        /// <param name="c">Color of text words</param>
        /// <param name="textHeight">height of the text</param>
        /// <returns></returns>
        public Text CreateText(Vector3 basepoint, string content, Color c, float textHeight, Text.HAlign hAlign, Text.VAlign vAlign) //0
        {
            // Always files in background with layer 0 requested; AddToManager may still swap in
            // the active layer.
            Text newText = new Text(IdentityManager.GetNewID());
            newText.Basepoint = basepoint;
            newText.Content = content;
            newText.HorizontalAlignment = hAlign;
            newText.VerticalAlignment = vAlign;
            newText.Color = c;
            newText.Font = new Font("Arial", textHeight);
            newText.Layer = 0;
            AddToManager(newText.Layer, newText, Bucket.Background);
            return newText;
        }
        #region adding productinserts and supporting methods

        public ProductInsert AddProductLocation(Vector3 location, Product product, double orientation)
        {
            // Chains down to the four-argument overload, which does all the work.
            return AddProductLocation(location, product, orientation, null);
        }

        public ProductInsert AddProductLocation(Vector3 location, Product product)
        {
            // Orientation defaults to 0.
            return AddProductLocation(location, product, 0);
        }

        public ProductInsert AddProductLocation(Vector3 location, Product product, double orientation, string newLabel)
        {
            // Products share one base block per product ID through the pattern manager, and one is
            // only built when none is registered yet.
            BlockDefinition bDef = GetProductBlock(product.ID);
            if (bDef == null)
            {
                bDef = CreateProductBlock(product);
            }

            ProductInsert newObj = new ProductInsert(IdentityManager.GetNewID(), product.ID,
                location, bDef);
            newObj.Orientation = orientation;
            // Attributes come from a deep copy of the definition so each insert edits its own
            // attribute objects rather than the shared definition's.
            if (bDef.Attributes != null && bDef.Attributes.Count() > 0)
            {
                BlockDefinition template = (BlockDefinition)bDef.DeepCopy();
                newObj.Attributes = template.Attributes;
            }

            // Only luminaires use the luminaire layer. Every other type, including ones
            // CreateProductBlock puts on the generic Products layer, lands on the controls layer
            // here.
            if (product.Type == Product.ObjectType.Luminaire)
            {
                newObj.Layer = (int)LayerManager.SystemLayers.Products_Luminaires;
            }
            else
            {
                newObj.Layer = (int)LayerManager.SystemLayers.Products_Controls;
            }

            // The insert is stored before its attributes are added, so the PID lookup below runs
            // with the ID already registered.
            AddToManager(newObj.Layer, newObj, Bucket.Products);

            if (ShowProductLabels)
            {
                AddLabelAttribute(newObj, product);
            }
            // PID and Catalog are always attempted. They only add a new attribute when their flag
            // is on, but update an existing one regardless.
            AddPIDLable(newObj);
            AddCatalogLable(newObj);

            // When the pattern manager returns a pattern block, it replaces the base block as this
            // insert's symbol; otherwise the base block stays.
            BlockDefinition patternDef = SensorPatternMgr.GetSymbolPattern(bDef, newObj, product);
            if (patternDef != null)
            {
                newObj.BlockReference = patternDef;
            }
            return newObj;
        }

        //used to connect with label changes stored in the project level products. 
        public EntityChanges UpdateProductLabel(ProductInsert prod)
        {
            // Every insert of the same product is updated, not only the one passed. ToArray never
            // yields null, so instances is at worst empty.
            ProductInsert[] instances = GetProductsByProductID(prod.ProductID);
            Product dbProd = ProjectProducts.GetProduct(prod.ProductID);

            if (instances != null && dbProd != null)
            {
                foreach (ProductInsert insert in instances)
                {
                    if (ShowProductLabels)
                    {
                        insert.UpdateAttribute("Label", dbProd.Label);
                    }
                }
            }

            // All instances are reported as modified even when ShowProductLabels is off and
            // nothing changed.
            EntityChanges ec = new EntityChanges();
            ec.ModifiedEnts(instances);
            return ec;
        }

        /// <summary>
        /// Builds a free Text that is neither stored here nor given a layer. Only its content and
        /// basepoint are returned to the caller, while the real label lives as an attribute on the
        /// insert.
        /// </summary>
        public Text AddProductAttribute(ref ProductInsert symbol, Vector3 offset, 
            string label, BlockAttribute.Position alignment)
        {
            //place an attached labelText resource to the symbol for non-primary properties
            Text labelText = new Text(IdentityManager.GetNewID())
            {
                Content = label,
                IsScreenLocked = false,
                Font = new Font(FontFamily.GenericSansSerif, 1f),
                HorizontalAlignment = Text.HAlign.Left,
                VerticalAlignment = Text.VAlign.Top
            };
            // The attribute uses label as both key and value, centered and top-aligned, then is
            // placed relative to the insert's current block reference.
            symbol.AddAttribute(label, label, ProductLabelHeight, alignment, offset, Text.HAlign.Center, Text.VAlign.Top);
            symbol.ResetAttLocation(alignment, symbol.BlockReference);
            labelText.Basepoint = offset;
            return labelText;
        }

        #region Tag for PID
        public List<Entity> AddPIDLable(IList<ProductInsert> inserts)
        {
            // Returns each insert itself, one per input, in input order.
            List<Entity> adds = new List<Entity>();
            foreach (ProductInsert pi in inserts)
            {
                adds.Add(AddPIDLable(pi));
            }
            return adds;
        }
        
        public Entity AddPIDLable(ProductInsert insert)
        {
            // The PID text is derived from this designer's ID and the insert's ID, so it changes
            // when an insert is re-IDed.
            string nextID = ProjectProducts.project.DisplayIDManager.GetIDString(ParentDesignerID, insert.ID);
            // An existing PID attribute is refreshed even when ShowPID is off, which is how
            // turning the flag off hides it.
            if (insert.Attributes.ContainsKey("PID")) {
                if (insert.Attributes["PID"].Value != nextID) {
                    (insert.Attributes["PID"]).Value = nextID;
                }
                insert.Attributes["PID"].Visible = ShowPID;
                insert.Attributes["PID"].TextHeight = ProductLabelHeight;
                // Placement is measured against the product's base block from the pattern manager,
                // not the insert's pattern block.
                insert.ResetAttLocation(BlockAttribute.Position.Bottom, SensorPatternMgr.GetProductBlockDef(insert.ProductID));
            }
            else if (ShowPID) {
                // A new PID attribute is created only while ShowPID is true.
                insert.AddAttribute("PID", nextID, this.ProductLabelHeight, BlockAttribute.Position.Bottom).Visible = ShowPID;
                insert.ResetAttLocation(BlockAttribute.Position.Bottom, SensorPatternMgr.GetProductBlockDef(insert.ProductID));
            }

            return insert;
        }
        #endregion
        #region Tag for Catalog
        public List<Entity> AddCatalogLable(IList<ProductInsert> inserts)
        {
            List<Entity> adds = new List<Entity>();
            foreach (ProductInsert pi in inserts)
            {
                adds.Add(AddCatalogLable(pi));
            }
            return adds;
        }

        public Entity AddCatalogLable(ProductInsert insert)
        {
            // Inserts whose product is not in the project are returned unchanged.
            var prod = ProjectProducts.GetProduct(insert.ProductID);
            if (prod != null) {
                if (insert.Attributes.ContainsKey("Catalog")) {
                    // The value is copied from the project product each time, so catalog edits
                    // show up on the next call.
                    insert.Attributes["Catalog"].Value = prod.Catalog;
                    insert.Attributes["Catalog"].Visible = ShowProductCatalog;
                    insert.Attributes["Catalog"].TextHeight = ProductLabelHeight;
                    insert.ResetAttLocation(BlockAttribute.Position.Bottom, SensorPatternMgr.GetProductBlockDef(prod.ID));
                }
                else if (ShowProductCatalog) {
                    insert.AddAttribute("Catalog", prod.Catalog, this.ProductLabelHeight, BlockAttribute.Position.Bottom).Visible = ShowProductCatalog;
                    insert.ResetAttLocation(BlockAttribute.Position.Bottom, SensorPatternMgr.GetProductBlockDef(prod.ID));
                }
            }

            return insert;
        }


        #endregion

        #endregion

        /// <summary>
        /// A ICommand is over the product grid which provides no additional information regarding what type the item is,
        /// nor the layers the item resides on.  That information is present here.
        /// </summary>
        /// <param name="ids">The IDS suggested by the top level ICommand or grid.</param>
        /// <param name="filters">Entity types that we need to meet requirements for.</param>
        /// <returns></returns>
        public Entity[] GetEntities(int[] ids, SelectionFilter[] filters)
        {
            // IDs with no match or on a locked layer are dropped, so the result can be shorter
            // than ids and loses positional correspondence.
            List<Entity> foundents = new List<Entity>();
            for (int a = 0; a < ids.Length; a++)
            {
                Entity e = GetEntities(ids[a], filters);
                if(e != null)
                {
                    foundents.Add(e);
                }
            }
            return foundents.ToArray();
        }

        /// <summary>
        /// A ICommand is over the product grid which provides no additional information regarding what type the item is,
        /// nor the layers the item resides on.  That information is present here.
        /// </summary>
        /// <param name="id">The ID suggested by the top level ICommand or grid.</param>
        /// <param name="filters">Entity types that we need to meet requirements for.</param>
        /// <returns></returns>
        public Entity GetEntities(int id, SelectionFilter[] filters, bool layerFilter = true)
        {
                Entity ent = null;
                // Filters are tried in array order and the first bucket holding the ID wins.
                // Background matches reject image frames unless Images is also among the filters.
                // The Images filter accepts only image frames from background and keeps looking
                // otherwise. Example: filters {Background} with the ID of an ImageFrame give null;
                // {Background, Images} return it.
                foreach (SelectionFilter filter in filters)
                {
                    if (filter == SelectionFilter.Products)
                    {
                        ProductInsert pi = null;
                        if (products.TryGetValue(id, out pi))
                        {
                            ent = pi; //if products contains id, assign var to value segregate by layer names
                            break;
                        }

                    }
                    else if (filter == SelectionFilter.Connections)
                    {
                        if (wires.TryGetValue(id, out ent))
                        {
                            break;
                        }
                    }
                    else if (filter == SelectionFilter.Rooms)
                    {
                        Room room = null;
                        if (rooms.TryGetValue(id, out room))
                        {
                            ent = room;//rooms uses room label thus names of 0 are associated with rooms
                            break;
                        }
                    }
                    else if (filter == SelectionFilter.Background)
                    {
                        if (background.TryGetValue(id, out ent))//ent overwrites the Entity var
                        {
                            // filters.Contains is the LINQ extension over the array, so Images
                            // anywhere in the list enables image frames here.
                            if (filters.Contains(SelectionFilter.Images) || !(ent is ImageFrame))
                            { break; }
                            else
                            { ent = null; break; }
                        }

                    }
                    else if (filter == SelectionFilter.Images)
                    {
                        if (background.TryGetValue(id, out ent))//ent overwrites the Entity var
                        {
                            if (ent is ImageFrame)
                            { break; }
                            else
                            { ent = null; }
                        }

                    }
                }

                // Entities on a locked layer are treated as absent, unless layerFilter is false.
                // Unknown layers count as unlocked.
                if (ent != null && layerFilter)
                {
                    Layer l = Layers.GetLayer(ent.Layer);
                    if (l != null && l.Mode == Layer.Modes.Locked)
                    {
                        return null;
                    }
                }
                return ent;
        }

        #region Depricated
        /// <summary>
        /// Matches the exact runtime type. Rooms, though Polyline subtypes, are therefore left out,
        /// and products and blocks are never searched.
        /// </summary>
        public List<Polyline> GetAllLines()
        {
            List<Polyline> allLines = new List<Polyline>();
            GetTypeFromEnts(BackgroundEntities, ref allLines);
            GetTypeFromEnts(wires.Values.ToArray(), ref allLines);
            GetTypeFromEnts(rooms.Values.ToArray(), ref allLines);
            return allLines;
        }

        public List<T> GetAllType<T>() where T:Entity
        {
            // Same exact-type match as GetAllLines over background, wires and rooms.
            // GetAllType<Rectangle> does not return Text or ImageFrame.
            List<T> allLines = new List<T>();
            GetTypeFromEnts(BackgroundEntities, ref allLines);
            GetTypeFromEnts(wires.Values.ToArray(), ref allLines);
            GetTypeFromEnts(rooms.Values.ToArray(), ref allLines);
            return allLines;
        }

        /// <summary>
        /// Appends to the caller's list rather than replacing it, so repeated calls accumulate.
        /// </summary>
        public static void GetTypeFromEnts<T>(IList<Entity> ents, ref List<T> lines) where T:Entity
        {
            foreach(Entity e in ents)
            {
                if(e.GetType() == typeof(T))
                {
                    lines.Add(e as T);
                }
            }
        }
        /// <summary>
        /// search through all children of all layers for layers of interest.
        /// </summary>
        /// <returns></returns>
        public List<Layer> GetAllLayersFlattened()
        {
            // Walks the layer tree from the top-level layers and collects every descendant in one
            // list.
            List<Layer> flatLayers = new List<Layer>();
            Layers.GetAllLayersFlat(Layers.GetLayers, ref flatLayers);
            return flatLayers;
        }
        #endregion

        public Dictionary<BlockDefinition, List<BlockInsert>> GetBlockLookup()
        {
            // Maps each block definition to the background BlockInserts whose BlockID matches.
            // Definitions with no such insert get no entry.
            Dictionary<BlockDefinition, List<BlockInsert>> BlockInserts = new Dictionary<BlockDefinition, List<BlockInsert>>();
            List<BlockInsert> bis = new List<BlockInsert>();

            GetTypeFromEnts(this.BackgroundEntities, ref bis);
            foreach(BlockDefinition def in this.blocks.Values)
            { 
                var usedBlockRefs = bis.Where(x=>x.BlockID == def.ID);
                if(usedBlockRefs != null && usedBlockRefs.Count() > 0) //adds every existing block definition in the dictionary
                {
                    BlockInserts.Add(def, usedBlockRefs.ToList());
                }
            }
            // Product symbols are keyed by product ID. Before mapping, each attribute key an
            // insert carries is copied into its block reference with an empty value, so the
            // definition lists every attribute its inserts use. This edits the shared block
            // definitions.
            foreach(KeyValuePair<int,BlockDefinition> def in this.SensorPatternMgr.GetProductSymbols())
            {
                var usedProdRefs = Products.Where(x => x.ProductID == def.Key);
                foreach(ProductInsert itm in usedProdRefs)
                {
                    foreach (string key in itm.Attributes.Keys)
                    {
                        if (!itm.BlockReference.Attributes.ContainsKey(key))
                        {
                            BlockAttribute ba = itm.Attributes[key].DeepCopy();
                            ba.Value = "";
                            itm.BlockReference.Attributes.Add(key, ba);
                        }
                    }
                }
                if (usedProdRefs != null && usedProdRefs.Count() > 0)
                {
                    BlockInserts.Add(def.Value, usedProdRefs.Cast<BlockInsert>().ToList());
                }
            }
            return BlockInserts;
        }

        /// <summary>
        /// Selections are made in such a way that ID's represent both block and blockreference entities
        /// This filter helps to determine what users actually want to select in these instances
        /// </summary>
        /// <param name="pickedID">Current ID picked or selected</param>
        /// <returns></returns>
        public Entity[] FilterEntSelection(int[] pickedIDs, SelectionFilter[] filter = null)
        {
            // A null filter means every filter, in the order Background, Connections, Products,
            // Rooms, Images.
            if (filter == null)
            {
                return GetEntities(pickedIDs, new SelectionFilter[] { SelectionFilter.Background, SelectionFilter.Connections, SelectionFilter.Products, SelectionFilter.Rooms, SelectionFilter.Images });
            }
            else
            {
                return GetEntities(pickedIDs, filter);
            }
        }
        /// <summary>
        /// Selections are made in such a way that ID's represent both block and blockreference entities
        /// This filter helps to determine what users actually want to select in these instances
        /// </summary>
        /// <param name="pickedID">Current ID picked or selected</param>
        /// <returns></returns>
        public Entity FilterEntSelection(int pickedID, SelectionFilter[] filter = null, bool layerFilter = true)
        {
            if (filter == null)
            {
                // Same default filter set as the array overload. layerFilter is passed through so
                // locked layers can be searched.
                return GetEntities(pickedID, new SelectionFilter[] { SelectionFilter.Background, SelectionFilter.Connections, SelectionFilter.Products, SelectionFilter.Rooms, SelectionFilter.Images }, layerFilter);
            }
            else
            {
                return GetEntities(pickedID, filter, layerFilter);
            }
        }

        /// <summary>
        /// Selections are made in such a way that ID's represent both block and blockreference entities
        /// This filter helps to determine what users actually want to select in these instances
        /// </summary>
        /// <param name="pickedID">Current ID picked or selected</param>
        /// <returns></returns>
        public int FilterIdSelection(int pickedID, SelectionFilter[] filter = null)
        {

            // The locked-layer check is always on here. 0 signals that nothing matched.
            Entity found = FilterEntSelection(pickedID, filter, true);
            if (found != null)
            {
                return found.ID;
            }
            else {
                return 0; //failure type
            }
        }

        /// <summary>
        /// Selections are made in such a way that ID's represent both block and blockreference entities
        /// This filter helps to determine what users actually want to select in these instances
        /// </summary>
        /// <param name="pickedID">Current ID picked or selected</param>
        /// <returns></returns>
        public int[] FilterIdSelection(int[] pickedIDs, SelectionFilter[] filter = null)
        {

            // Returns null rather than an empty array when nothing matched.
            Entity[] found = FilterEntSelection(pickedIDs, filter);
            if (found != null && found.Count() > 0)
            {
                int[] nfound = new int[found.Count()];
                for (int i = 0; i < nfound.Length; i++)
                {
                    nfound[i] = found[i].ID;
                }
                return nfound;
            }
            else
            {
                return null; //failure type
            }
        }

        public List<ProductInsert> GetRoomProducts(Room room)
        {
            List<ProductInsert> roomprods = new List<ProductInsert>();
            foreach (ProductInsert v in products.Values)
            {
                // The test point starts at the insert basepoint and is moved by the base block's
                // bounds basepoint. It is a temporary Point with ID -1 and is never stored.
                Point p = new Point(v.Basepoint, -1);
                BlockDefinition bd = SensorPatternMgr.GetProductBlockDef(v.ProductID);
                if (bd != null)
                {
                    if (bd.Bounds == null) { bd.GetBounds(); }
                    if (bd.Bounds != null)
                    {
                        p.Location += bd.Bounds.Basepoint;
                        // Only orientations beyond ±1 rotate the test point. Example: an insert at
                        // (10,10) whose bounds basepoint is (1,0), orientation 0, is tested at
                        // (11,10).
                        if (v.Orientation > 1 || v.Orientation < -1)
                        {
                            p.Rotate(v.Basepoint, v.Orientation);
                        }
                    }
                }
                if (GeometryUtilities.IsPointInPolygon(room.Vertices, p.Location))
                {
                    roomprods.Add(v);
                }
            }
            return roomprods;
        }

        public List<ProductInsert> GetProductsInRegion(Vector3[] points)
        {
            List<ProductInsert> roomprods = new List<ProductInsert>();
            foreach (ProductInsert v in products.Values)
            {
                // Same test as GetRoomProducts, but measured against the insert's own block
                // reference, so pattern blocks affect the point.
                Point p = new Point(v.Basepoint, -1);
                if (v.BlockReference != null)
                {
                    if (v.BlockReference.Bounds == null) { v.BlockReference.GetBounds(); }
                    if (v.BlockReference.Bounds != null)
                    {
                        p.Location += v.BlockReference.Bounds.Basepoint;
                        if (v.Orientation > 1 || v.Orientation < -1)
                        {
                            p.Rotate(v.Basepoint, v.Orientation);
                        }
                    }
                }
                if (GeometryUtilities.IsPointInPolygon(points, p.Location))
                {
                    roomprods.Add(v);
                }
            }
            return roomprods;
        }

        public List<ProductInsert> GetRoomProducts(int roomID)
        {
            // Unknown room IDs give null, not an empty list.
            if (rooms.ContainsKey(roomID))
            {
                Room r = rooms[roomID];
                return GetRoomProducts(r);
            }
            return null;
        }

        public Dictionary<Room, List<ProductInsert>> GetProductsGroupedByRoom()
        {
            Dictionary<Room, List<ProductInsert>> productsByRoom = new Dictionary<Room, List<ProductInsert>>();
            // A product inside overlapping rooms is listed under each of them.
            foreach (Room r in rooms.Values)
            {
                productsByRoom.Add(r, GetRoomProducts(r));
            }
            return productsByRoom;
        }

        public Dictionary<int, Room> GetProductRoomList()
        {
            Dictionary<Room, List<ProductInsert>> prodsInRooms = GetProductsGroupedByRoom();
            Dictionary<int, Room> prodRoomLinks = new Dictionary<int, Room>();
            foreach (Room k in prodsInRooms.Keys)
            {
                foreach (ProductInsert v in prodsInRooms[k])
                {
                    // A product in several rooms ends up linked to the last room visited, as each
                    // assignment overwrites the previous one.
                    prodRoomLinks[v.ID] = k; //avoids all kinds of problems
                }
            }
            return prodRoomLinks;
        }

        /// <summary>
        /// Gets all the rooms in the project.
        /// </summary>
        /// <returns></returns>
        public List<Room> GetRooms()
        {
            List<Room> ordRooms = rooms.Values.ToList();
            // String.Compare is culture-sensitive text order, not numeric, so "Room 10" sorts
            // before "Room 2".
            ordRooms.Sort((x, y) => String.Compare(x.Label, y.Label));
            return ordRooms;
        }

        #region Dictionary accessors

        /// <summary>
        /// Returns the live dictionary, so callers' edits change this manager directly.
        /// </summary>
        public Dictionary<int, Room> GetRoomDictionary() { return this.rooms; }

        #endregion
        #endregion

        public ProductManager SetProductManager(ProductManager products)
        {
            // Needed after loading or copying, since the product manager is not saved. The pattern
            // and room managers are saved, so when present they are rebound to this instance
            // rather than recreated.
            this.ProjectProducts = products;
            if (this.SensorPatternMgr == null)
            {
                this.SensorPatternMgr = new SensorPatternManager2(this, products);
            }
            else { this.SensorPatternMgr.SetEntMgrAndProdMgr(this, this.ProjectProducts); }
            if(this.RoomLabels == null)
            {
                this.RoomLabels = new RoomManager(this);
            }
            else { this.RoomLabels.SetEntityManager(this); }
            return ProjectProducts;
        }

        /// <summary>
        /// Private Method.
        /// </summary>
        private void CleanUpRoomlines()
        {
            // Called from OnDeserialized so loaded rooms have no repeated vertices.
            foreach (Room r in rooms.Values)
            {
                r.CleanUpRepeatedVerticies();
            }
        }

        /// <summary>
        /// Returns a nullable string object (a string that can be null)
        /// if the product insert is actually associated with the database product templates.
        /// </summary>
        /// <param name="prod"></param>
        /// <returns></returns>
        public string GetProductLabel(ProductInsert prod)
        {
            // Despite the name, returns the product's Catalog text. It gives null when the insert
            // is null, the product is not in the project, or the catalog is empty.
            if (prod != null)
            {
                Product labeledProd = this.ProjectProducts.GetProduct(prod.ProductID);
                if (labeledProd != null && !string.IsNullOrEmpty(labeledProd.Catalog))
                {
                    return labeledProd.Catalog;
                }
            }
            return null;
        }

        #region Managing Entities

        #region Adding Entities

        /// <summary>
        /// General purpose AddEnt - requires the definition of a bucket (groups) to place the entity into.
        /// </summary>
        /// <param name="ent"></param>
        /// <param name="bucket"></param>
        public void AddToManager(int layer, Entity ent, Bucket bucket)
        {
            //Layering mechanism.  Default layer is 0.
            //negative layers are protected special layers for connections, text, 
            ent.Layer = layer;
            // A non-system active layer wins over the requested layer; system layers leave the
            // requested layer in place.
            if (Layers.ActiveLayer != null && !Layers.ActiveLayer.IsSystemLayer)
            { ent.Layer = Layers.ActiveLayer.ID; }
            // Dictionary.Add throws on a duplicate ID, and the casts for Products, Rooms and
            // Blocks throw when ent has another type.
            switch (bucket)
            {
                case Bucket.Background:
                    background.Add(ent.ID, ent);
                    break;
                case Bucket.Products:
                    products.Add(ent.ID, (ProductInsert)ent);
                    break;
                case Bucket.Wires:
                    wires.Add(ent.ID, ent);
                    break;
                case Bucket.Rooms:
                    rooms.Add(ent.ID, (Room)ent);
                    break;
                case Bucket.Blocks:
                    blocks.Add(ent.ID, (BlockDefinition)ent);
                    break;
                default:
                    background.Add(ent.ID, ent);
                    break;
            }
        }

        /// <summary>
        /// Stores entities under their existing IDs, replacing any entry with the same key rather
        /// than throwing. The ID manager is not reseeded here; SetEntities does that.
        /// </summary>
        public void TakeUndoRedoEnts(IList<Entity> ents)
        {
            if (ents != null)
            {
                foreach (Entity e in ents)
                {
                    bool known = false;
                    // ProductInsert is tested before BlockInsert because it is a BlockInsert
                    // subtype and would otherwise fall into the plain-insert branch.
                    if (e is ProductInsert)
                    {
                        known = true;
                        products[e.ID] = (ProductInsert)e;
                    }
                    else if (e is IConnectable)
                    {
                        // Connectable entities with no positive ConnectionID are not wires and
                        // drop through to background.
                        if (((IConnectable)e).ConnectionID > 0)
                        {
                            wires[e.ID] = e;
                            known = true;
                        }
                    }
                    else if (e is Room)
                    {
                        rooms[e.ID] = (Room)e;
                        known = true;
                    }
                    else if (e is BlockInsert)
                    {
                        // Plain block inserts get their BlockReference rebound to the stored
                        // definition and are then filed in background, since known stays false.
                        BlockInsert be = (BlockInsert)e;
                        if (blocks.ContainsKey(be.BlockID))
                        { be.BlockReference = blocks[be.BlockID]; }
                    }
                    else if (e is BlockDefinition)
                    {
                        BlockDefinition be = (BlockDefinition)e;
                        blocks[be.ID] = be;
                        known = true;
                    }
                    if (!known)
                    {
                        background[e.ID] = e;
                    }
                }
            }
        }

        public void SetEntities(IList<Entity> ents)
        {
            // Merges rather than clears: entities already held but not in ents are kept.
            TakeUndoRedoEnts(ents);
            IdentityManager = new IDManager(GetHighestID());
        }
        #endregion

        #region Accessing Entity Clusters
        /// <summary>
        /// Each access copies the values into a new array, so iterating it while adding or removing
        /// entities does not throw.
        /// </summary>
        public Entity[] BackgroundEntities { get { return background.Values.ToArray(); } }
        public ProductInsert[] Products { get { return products.Values.ToArray(); } }
        public BlockDefinition[] Blocks { get { return blocks.Values.ToArray(); } }

        public List<ProductInsert> GetInsertsThatCanHaveMultipleChildren()
        {
            List<ProductInsert> mCProd = new List<ProductInsert>();
            // Collects every insert of each product that the product manager reports as supporting
            // multiple children.
            Product[] mCProducts = ProjectProducts.GetProductsSupportMultipleChildren().ToArray();
            foreach (Product p in mCProducts)
            {
                mCProd.AddRange(GetProductsByProductID(p.ID));
            }
            return mCProd;
        }

        public BlockDefinition[] GetProductSymbols()
        {
            // Only the cached product blocks; the base symbols held by the pattern manager are not
            // included.
            return productBlocks.Values.ToArray();
        }

        public Dictionary<int, Layer> GetLayers()
        {
            Dictionary<int, Layer> layers = new Dictionary<int, Layer>();
            // Only top-level layers are included; children are reachable through each layer's own
            // list.
            foreach (Layer l in this.Layers.GetLayers)
            { layers.Add(l.ID, l); }
            return layers;
        }

        public Entity[] GetEntitiesByLayer(int layerID, bool IncludeChildLayers = false)
        {
            Layer curLayer = Layers.GetLayer(layerID);
            if(curLayer != null)
            {
                // A concurrent bag lets the parallel loops add from several threads. The order of
                // the returned entities is therefore not fixed.
                ConcurrentBag<Entity> entsOnLayer = new ConcurrentBag<Entity>();// every ent ID, results in a lot of collisions
                Parallel.ForEach(this.background.Values, (ent) =>
                {
                    FindEntsOnLayer(layerID, ent, entsOnLayer);
                });
                // Only direct children of the layer are scanned, and only in background.
                if (IncludeChildLayers)
                {
                    List<Layer> children = curLayer.GetChildren;
                    foreach (Layer child in children)
                    {
                        Parallel.ForEach(this.background.Values, (ent) =>
                        {
                            FindEntsOnLayer(child.ID, ent, entsOnLayer);
                        });
                    }
                }
                // Buckets are searched in turn and the search stops at the first one with matches.
                // Example: a layer holding two rooms and three products returns only the two
                // rooms.
                if (entsOnLayer.Count() > 0)
                {
                    return entsOnLayer.ToArray();
                }
                //it's expected they'll find it eventually since it should exist somewhere
                Parallel.ForEach(this.rooms.Values, (ent) =>
                {
                    FindEntsOnLayer(layerID, ent, entsOnLayer);
                });
                if (entsOnLayer.Count() > 0)
                {
                    return entsOnLayer.ToArray();
                }
                Parallel.ForEach(this.products.Values, (ent) =>
                {
                    FindEntsOnLayer(layerID, ent, entsOnLayer);
                });
                if (entsOnLayer.Count() > 0)
                {
                    return entsOnLayer.ToArray();
                }
                Parallel.ForEach(this.wires.Values, (ent) =>
                {
                    FindEntsOnLayer(layerID, ent, entsOnLayer);
                });
                return entsOnLayer.ToArray();
            }
            // An unknown layer ID gives null, not an empty array.
            return null;
        }

        private void FindEntsOnLayer(int layerID, Entity ent,ConcurrentBag<Entity> found)
        {
            if(ent.Layer == layerID)
            {
                found.Add(ent);
            }
        }

        /// <summary>
        /// Get Entity set for a given ConnectionID grouping wire ends.
        /// </summary>
        /// <returns></returns>
        public Entity[] GetEntitiesByConnectionID(int id, bool lookInBackground = false)
        {
            List<Entity> found = new List<Entity>();
            FindEntByConnectionID(wires.Values.ToArray(), id, ref found);
            // Background is searched only if fewer than two wire ends were found in wires and the
            // caller asked for it.
            if (found.Count < 2 & lookInBackground)
            {
                FindEntByConnectionID(background.Values.ToArray(), id, ref found);
            }
            return found.ToArray();
        }

        /// <summary>
        /// Helper Method for GetEntByConnectionID
        /// </summary> 
        /// <param name="ents"></param>
        /// <param name="id"></param>
        private void FindEntByConnectionID(IList<Entity> ents, int id, ref List<Entity> found)
        {
            foreach (Entity e in ents)
            {
                if (e is IConnectable)
                {
                    IConnectable connection = (IConnectable)e;
                    // A non-positive ConnectionID never matches, so asking for 0 or a negative ID
                    // returns nothing.
                    if (connection.ConnectionID > 0 && connection.ConnectionID == id)
                    {
                        found.Add(e);
                    }
                }
            }
        }

        public Entity GetEntity(int id)
        {
            // Block definitions are not searched; GetBlock covers those.
            if (products.ContainsKey(id))
            {
                return products[id];
            }
            else if (wires.ContainsKey(id))
            {
                return wires[id];
            }
            else if (rooms.ContainsKey(id))
            {
                return rooms[id];
            }
            else if (background.ContainsKey(id))
            {
                return background[id];
            }
            return null;
        }

        public Entity GetBlock(int ID)
        {
            // Ordinary blocks are checked before the product block cache.
            if (blocks.ContainsKey(ID))
            {
                return blocks[ID];
            }
            else if (productBlocks.ContainsKey(ID))
            {
                return productBlocks[ID];
            }
            return null;
        }

        public BlockDefinition GetProductBlock(int productID)
        {
            // Returns the pattern manager's base symbol for the product, or null before a product
            // manager has been set.
            if (this.SensorPatternMgr != null)
            {
                return this.SensorPatternMgr.GetProductBlockDef(productID);
            }
            return null;
        }

        public ProductInsert GetProductInstance(int ID)
        {
            if (products.ContainsKey(ID))
            {
                return products[ID];
            }
            return null;
        }

        public ProductInsert[] GetAllProducts()
        {
            return products.Values.ToArray();
        }

        public Entity[] GetAllWires()
        {
            return wires.Values.ToArray();
        }

        public Entity GetConnectionEnt(int ID)
        {
            if (wires.ContainsKey(ID))
            {
                return wires[ID];
            }
            return null;
        }
        #endregion

        #region Remove entities
        /// <summary>
        /// Private Method.
        /// </summary>
        private void AddEntity(Entity ent)
        {
            // Background only. Dictionary.Add throws if the ID is already present.
            background.Add(ent.ID, ent);
        }

        /// <summary>
        /// Remove an entity from the list of entities directly by ID.  
        /// If you have an entity instance use RemoveEntities() instead.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public Entity RemoveEntity(int id)
        {
            // Buckets are checked in the same order as GetEntity, plus blocks last. The product
            // block cache is never touched here.
            if (products.ContainsKey(id))
            {
                ProductInsert product = products[id];
                products.Remove(id);
                return product;
            }
            else if (wires.ContainsKey(id))
            {
                Entity ent = wires[id];
                wires.Remove(id);
                return ent;
            }
            else if (rooms.ContainsKey(id))
            {
                Room ent = rooms[id];
                rooms.Remove(id);
                return ent;
            }
            else if (background.ContainsKey(id))
            {
                Entity ent = background[id];
                background.Remove(id);
                return ent;
            }
            else if (blocks.ContainsKey(id))
            {
                BlockDefinition ent = blocks[id];
                blocks.Remove(id);
                return ent;
            }
            return null;
        }

        /// <summary>
        /// the Entity type passed must have an ID that was loaded by the entity manager
        /// THis is the preferred method to remove items of any type (came from various grids, or were defined by project loader)
        /// </summary>
        /// <param name="ents"></param>
        public Entity[] RemoveEntities(IList<Entity> ents)
        {
            // Removal goes by ID only. The returned entities are the stored instances, which may
            // be different objects from those passed in. Null items and unknown IDs are skipped.
            List<Entity> removed = new List<Entity>();
            if (ents != null)
            {
                foreach (Entity itm in ents)
                {
                    if (itm != null)
                    {
                        Entity rem = RemoveEntity(itm.ID);
                        if (rem != null)
                        {
                            removed.Add(rem);
                        }
                    }
                }
            }
            return removed.ToArray();
        }


        /// <summary>
        /// This is here for internal use only to remove entities that are not present in the client at all
        /// </summary>
        /// <param name="ents">The IDs you are trying to remove</param>
        /// <returns>The IDs that were successfully removed</returns>
        public Entity[] RemoveEntities(IList<int> ents)
        {
            // Same as the entity overload but taking bare IDs; unmatched IDs are simply skipped.
            List<Entity> removed = new List<Entity>();
            if (ents != null)
            {
                foreach (int id in ents)
                {
                    Entity rem = RemoveEntity(id);
                    if (rem != null)
                    {
                        removed.Add(rem);
                    }

                }
            }
            return removed.ToArray();
        }

        /// <summary>
        /// Removes ents from a specified layer, with the option of also removing the entities stored on them.
        /// </summary>
        /// <param name="layerID"></param>
        /// <param name="RemoveEntities">Determines whether or not to also remove the attached entities from within the manager</param>
        public Entity[] RemoveLayer(int layerID, bool RemoveLayerEntities = true, bool isChild = false)
        {
            // The layer must exist; an unknown ID gives null and changes nothing.
            Layer rLayer = this.Layers.GetLayer(layerID);
            if (rLayer != null)
            {
                //removes from EntityManager, loses ID
                List<Entity> ents = GetEntitiesByLayer(layerID).ToList();
                // Here the entities stay stored under their old keys while their ID property
                // becomes 0.
                if (!RemoveLayerEntities)
                {
                    //removes ID but does not actually remove the entities from EntityManager
                    foreach (Entity e in ents)
                    {
                        e.ID = 0;
                    }
                }
                else
                {
                    RemoveEntities(ents);
                }

                //do same as above with children existing on the level in the rLayer (stores only on child layer)
                foreach (Layer child in rLayer.GetChildren)
                {
                    // Each child layer is handled by the same method with isChild set, so child
                    // entities are removed too, while only the top-level call removes the layer
                    // itself.
                    Entity[] childEnts = RemoveLayer(child.ID, RemoveLayerEntities, true);
                    if (childEnts != null)
                    {
                        ents.AddRange(childEnts);
                    }
                }
                //do in an recursive method and subdivide
                if (!isChild)
                {
                    // Only the outer call removes the layer from the manager; its children are
                    // handled by that removal.
                    Layers.RemoveLayer(rLayer);
                }//remove both the passed interest and the family line down
                return ents.ToArray();
            }
            return null;
        }

        public void ClearAllWires()
        {
            // Clears only the wires bucket; products and rooms that referred to them are not
            // touched.
            wires.Clear();
        }

        public LayerManager ResetLayerManager()
        {
            // Layers are rebuilt from the sample set and background entities return to layer 0.
            // Entities in other buckets keep their layer values.
            Layers.CreateSampleLayers();
            foreach(Entity e in background.Values)
            {
                e.Layer = 0;
            }
            return Layers;
        }
        #endregion // End of Remove entities
        #endregion

        #region Syncronization Methods

        /// <summary>
        /// <see cref="Type"/> ID will continue to rise.  Rather than save every adjusted ID this method derives
        /// what the IDcount should be from the Entities present.
        /// </summary>
        /// <returns></returns>
        internal int GetHighestID()
        {
            // Takes the maximum key of each non-empty bucket, product block cache included, then
            // the maximum of those. Example: background keys up to 1040, products up to 1102,
            // rooms up to 1010 give 1102. All empty gives 0.
            List<int> idCount = new List<int>();

            if (background != null && background.Count > 0)
            {
                idCount.Add(this.background.Keys.Max());
            }
            if (products != null && products.Count > 0)
            {
                idCount.Add(products.Keys.Max());
            }

            if (wires != null && wires.Count > 0)
            {
                idCount.Add(wires.Keys.Max());
            }
            if (blocks != null && blocks.Count > 0)
            {
                idCount.Add(blocks.Keys.Max());
            }
            if (productBlocks != null && productBlocks.Count > 0)
            {
                idCount.Add(productBlocks.Keys.Max());
            }
            if (rooms != null && rooms.Count > 0)
            {
                idCount.Add(rooms.Keys.Max());
            }

            if (idCount.Count > 0)
            {
                return idCount.Max();
            }
            else
            {
                return 0;
            }

        }

        /// <summary>
        /// Only gates TrackAdd; turning it off does not clear the entries already gathered.
        /// </summary>
        public bool ChangeTracking {
            get { return this.updateTracking; }
            set
            {
                this.updateTracking = value;
            }
        }

        public void TrackAdd(Entity add) {
            // Ignored entirely while tracking is off.
            if (this.updateTracking)
            {
                this.updateAvailable = true;
                this.Added.Add(add);
            }
        }

        public void GetChanges(out Entity[] added, out Entity[] removed)
        {
            // RefreshProductBlocks runs before the snapshot, and its CreateProductBlock calls go
            // through TrackAdd, so with tracking on the rebuilt product blocks appear in added.
            this.updateAvailable = false;
            RefreshProductBlocks();
            added = this.Added.ToArray();
            removed = this.Removed.ToArray();
            this.Added.Clear();
            this.Removed.Clear();
        }
        #region Productblocks, Rooms, and Tracking refreshes

        public BlockDefinition[] RefreshProductBlocks()
        {
            // Starts from an empty cache and reset patterns, so every call builds new block
            // definitions with new IDs.
            this.productBlocks.Clear();
            this.SensorPatternMgr.ResetPatterns();
            //generate a productblock (varied by symbolvariation), generate an attribute set for that BlockReference of each type of product.
            var prodGrouped = products.Values.GroupBy(x => x.ProductID);
            foreach(var p in prodGrouped)
            {
                // Inserts whose product is missing from the project keep their current
                // BlockReference.
                Product product = this.ProjectProducts.GetProduct(p.Key);
                if(product != null)
                {
                    // One base symbol per product, shared by all its inserts unless the pattern
                    // manager returns a per-insert pattern block.
                    BlockDefinition baseSymbol = CreateProductBlock(product);
                    foreach(ProductInsert itm in p)
                    {
                        if (this.ShowProductLabels)
                        {
                            AddLabelAttribute(itm, product);
                        }
                        BlockDefinition patternPiece = SensorPatternMgr.GetSymbolPattern(baseSymbol, itm, product);
                        if (patternPiece != null && !this.productBlocks.ContainsKey(patternPiece.ID))
                        {
                            this.productBlocks.Add(patternPiece.ID, patternPiece);
                        }
                        if (patternPiece != null)
                        {
                            itm.BlockReference = patternPiece;
                        }
                        else
                        {
                            itm.BlockReference = baseSymbol;
                        }
                        // Clears the refresh flag here, so the refresh-flag passes skip these
                        // inserts afterwards.
                        itm.refreshSymbol = false;
                    }
                }
            }

            // this wont always be correct - it reuses IDs as time goes on, so if an array id is duplicated locally
            // the id will be thought to exist and not be added.
            // It also uses a dictionary, it should be using a hashset if the reference was going to be kept.
            return this.productBlocks.Values.ToArray();
        }

        public void RefreshNonProductBlocks()
        {
            // The entities are copied to a list before the loop, so removing orphaned inserts
            // inside it does not disturb the iteration.
            foreach (BlockInsert b in this.BackgroundEntities.Where(x=> x is BlockInsert).ToList())
            {
                if (this.blocks.ContainsKey(b.BlockID))
                { b.BlockReference = this.blocks[b.BlockID]; }
                else
                {
                    // Inserts pointing at a definition no longer in blocks are deleted rather than
                    // left without a symbol.
                    this.RemoveEntity(b.ID);
                }
            }
        }

        public Entity[] SyncProductBlocks()
        {
            // Returns only the entities the pattern manager reports as added.
            EntityChanges diff = this.SensorPatternMgr.UpdatePatterns(this.Products);
            return diff.Added;
        }

        public Entity[] SyncProductRoomOutlines(List<Room> editedRooms)
        {
            //patterns govern the appearance of the symbols meant to be displayed - requiring a room property update on the clipping path might not be accurate.
            HashSet<Entity> added = new HashSet<Entity>(); //color / clippingpath changes here are managed in a differential fashion
            // Returns only inserts whose clipping path changed or whose room was edited; the
            // HashSet keeps each insert once.
            if (this.SensorPatternMgr.PatternsVisible)
            {
                List<ProductInsert> remaining = this.Products.ToList();
                if (rooms.Count > 0)
                {

                    Dictionary<Room, List<ProductInsert>> roomed = this.GetProductsGroupedByRoom();

                    foreach (Room room in roomed.Keys)
                    {
                        // self crossing rooms are skipped
                        if (room.IsSelfCrossing()) continue;
                        foreach (ProductInsert key in roomed[room])
                        {
                            if (key.ClippingPath == null)
                            {
                                added.Add(key);
                            }
                            else if (room.Vertices != key.ClippingPath.Vertices)
                            {
                                added.Add(key);
                            }
                            else if (editedRooms != null && editedRooms.Contains(room))
                            {
                                added.Add(key);
                            }
                            // Each product inside a room gets a fresh clipping polyline with ID
                            // -1, which is never stored in any bucket. A product in two rooms ends
                            // with the later room's path.
                            key.ClippingPath = new Polyline(-1, room.Vertices);
                            remaining.Remove(key);
                        }
                    }
                }
                // Products outside every usable room lose any clipping path, and are reported only
                // if they had one.
                foreach (ProductInsert key in remaining)
                {
                    if (key.ClippingPath != null)
                    {
                        added.Add(key);
                    }
                    key.ClippingPath = null;
                }
            }
            else
            {
                // With patterns hidden all clipping is dropped, reporting only inserts that had a
                // path.
                foreach (ProductInsert key in this.Products)
                {
                    if (key.ClippingPath != null)
                    {
                        added.Add(key);
                    }
                    key.ClippingPath = null;
                }
            }
            return added.ToArray();
        }
        public Entity[] SyncProductRoomOutlines()
        {
            return SyncProductRoomOutlines(null);
        }

        public void AddLabelAttribute(ProductInsert itm, Product product )
        {

            // Adds or updates the centered Label attribute with the product's label text at the
            // current label height.
            itm.AddAttribute(
                "Label",
                product.Label,
                this.ProductLabelHeight,
                BlockAttribute.Position.Center,
                null,
                Text.HAlign.Center,
                Text.VAlign.Center
                );
            // Short device labels get a width: length 3 gives 0, lengths 0, 1, 2 and 4 give 2.
            // Example: "PIR" gives 0, "OS" and "ABCD" give 2.
            if(product.Type == Product.ObjectType.Device && product.Label.Length <= 4)
            {
                if(product.Label.Length == 3)
                {
                    itm.Attributes["Label"].Width = 0;
                }
                else
                {
                    itm.Attributes["Label"].Width = 2;
                }
            }
            
        }

        public EntityChanges SyncAttributesOnRefreshFlag()
        {
            // Handles only inserts whose refreshSymbol is set, clearing the flag on collection.
            // Unlike CheckProductsForRefreshFlag it keeps each insert's block reference and text
            // heights.
            EntityChanges changed = new EntityChanges();
            var rfProd = new Dictionary<int, ProductInsert>();
            foreach (ProductInsert itm in products.Values)
            {
                if (itm.refreshSymbol)
                {
                    rfProd[itm.ID] = itm;
                    itm.refreshSymbol = false;
                }
            }
            var prodGrouped = rfProd.Values.GroupBy(x => x.ProductID);
            foreach (var grp in prodGrouped)
            {
                Product prod = this.ProjectProducts.GetProduct(grp.Key);
                foreach (ProductInsert itm in grp)
                {
                    if (prod != null && ShowProductLabels)
                    {
                        AddLabelAttribute(itm,  prod);
                    }

                    foreach (BlockAttribute a in itm.Attributes.Values)
                    {
                        // Label follows ShowProductLabels. Every other attribute gets Wipeout, and
                        // Zone also takes ShowProductZoneLabels, so Zone is both wiped out and
                        // visibility-controlled.
                        if (a.Label == "Label")
                        {
                            a.Visible = ShowProductLabels;
                        }
                        else
                        {
                            a.Wipeout = true;
                        }

                        if(a.Label == "Zone")
                        {
                            a.Visible = ShowProductZoneLabels;
                        }
                    }
                    // The Tag attribute mirrors the insert's Name: added at the top and placed
                    // whenever Name is set, removed when Name is empty.
                    if (!String.IsNullOrEmpty(itm.Name))
                    {
                        BlockAttribute tag = itm.AddAttribute("Tag", itm.Name, this.ProductLabelHeight,
                            BlockAttribute.Position.Top);
                        itm.ResetLableLocation("Tag", BlockAttribute.Position.Top, this.SensorPatternMgr.GetProductBlockDef(itm.ProductID));
                        tag.Visible = ShowProductTags;
                    }
                    else if (itm.Attributes.ContainsKey("Tag"))
                    {
                        itm.Attributes.Remove("Tag");
                    }
                    // Only refreshes an existing Catalog attribute; none is created here.
                    if (prod != null && itm.Attributes.ContainsKey("Catalog"))
                    {
                        itm.Attributes["Catalog"].Value = prod.Catalog;
                    }
                    // Every flagged insert is reported, even when its product is missing and
                    // nothing changed.
                    changed.ModifiedEnt(itm);
                }
            }
            return changed;
        }

        public EntityChanges CheckProductsForRefreshFlag()
        {
            // Like SyncAttributesOnRefreshFlag, but also rebuilds the symbol block, resets every
            // attribute's text height and position, and keeps a user-moved Tag in place.
            EntityChanges changed = new EntityChanges();
            var rfProd = new Dictionary<int, ProductInsert>();
            foreach (ProductInsert itm in products.Values)
            {
                if (itm.refreshSymbol)
                {
                    rfProd[itm.ID] = itm;
                    itm.refreshSymbol = false;
                }
            }
            var addedBlkRefs = new Dictionary<int, Entity>(); //prod.ID, Block Def
            var prodGrouped = rfProd.Values.GroupBy(x => x.ProductID);
            foreach (var grp in prodGrouped)
            {
                Product prod = this.ProjectProducts.GetProduct(grp.Key);
                foreach (ProductInsert itm in grp)
                {
                    // The first insert of each product builds a new base block and reports it.
                    // Later inserts of that product read it back through the pattern manager,
                    // where CreateProductBlock just registered it.
                    if (prod != null && !addedBlkRefs.ContainsKey(prod.ID))
                    {
                        itm.BlockReference = CreateProductBlock(this.ProjectProducts.GetProduct( grp.Key));
                        addedBlkRefs[itm.ProductID] = itm.BlockReference;
                        changed.ModifiedEnt(itm.BlockReference);
                    }
                    else if (prod != null) { itm.BlockReference = GetProductBlock(itm.ProductID); }
                    if (prod != null && ShowProductLabels)
                    {
                        AddLabelAttribute(itm,  prod);
                    }
                    
                    foreach (BlockAttribute a in itm.Attributes.Values)
                    {
                        a.TextHeight = this.ProductLabelHeight;
                        if (a.Label == "Label")
                        {
                            a.Visible = ShowProductLabels;
                        }
                        else
                        {
                            a.Wipeout = true;
                        }

                        if (a.Label == "Zone")
                        {
                            a.Visible = ShowProductZoneLabels;
                        }
                        // Repositions each attribute by its own alignment against the insert's
                        // current block.
                        itm.ResetLableLocation(a.Label, a.Alignment, itm.BlockReference);
                    }
                    if (!String.IsNullOrEmpty(itm.Name))
                    {
                        BlockAttribute tag = itm.AddAttribute("Tag", itm.Name, this.ProductLabelHeight,
                            BlockAttribute.Position.Top);
                        // Tags the user dragged keep their position; only their text and
                        // visibility are refreshed.
                        if (!tag.UserMoved)
                        {
                            itm.ResetLableLocation("Tag", BlockAttribute.Position.Top,
                                this.SensorPatternMgr.GetProductBlockDef(itm.ProductID));
                        }
                        tag.Visible = ShowProductTags;
                    }
                    else if (itm.Attributes.ContainsKey("Tag"))
                    {
                        itm.Attributes.Remove("Tag");
                    }
                    if (prod != null && itm.Attributes.ContainsKey("Catalog"))
                    {
                        itm.Attributes["Catalog"].Value = prod.Catalog;
                    }
                    changed.ModifiedEnt(itm);
                }
            }
            return changed;
        }

        private void ResetLabelLocationToCenter(ProductInsert itm)
        {
            // With patterns showing, the label moves to the base block's bounds basepoint, rotated
            // about the origin when orientation exceeds ±0.1. Otherwise the insert's own center
            // placement is used.
            if(this.SensorPatternMgr.PatternsVisible)
            {
                BlockDefinition bd = this.SensorPatternMgr.GetProductBlockDef(itm.ProductID);
                if (bd != null)
                {
                    var bounds = bd.GetBounds();
                    if (bounds != null)
                    {
                        Rectangle rbd = (Rectangle)bounds.DeepCopy();
                        if (Math.Abs(itm.Orientation) > 0.1)
                        {
                            rbd.Rotate(new Vector3(), itm.Orientation);
                        }
                        // Assumes the insert already has a Label attribute; the indexer throws
                        // when it does not.
                        itm.Attributes["Label"].Basepoint = rbd.Basepoint;
                    }
                }
            }
            else
            {
                itm.ResetLableLocation("Label", BlockAttribute.Position.Center);
            }
        }

        public void SetRefreshFlag(Product prd)
        {
            // Only marks the inserts; one of the refresh-flag passes must run to apply the change.
            foreach (ProductInsert itm in products.Values)
            {
                if (itm.ProductID == prd.ID)
                { itm.refreshSymbol = true; }
            }
        }

        #endregion

        public BlockDefinition CreateProductBlock(Product prd)
        {
            var variation = ProjectProducts.GetProductSymbol(prd.ID, this.SymbolType);
            Entity[] placeholder = null;
            // A missing or empty symbol is replaced by a 2 by 2 rectangle at the origin. When a
            // variation exists, the placeholder is written back into it so later requests see the
            // same shape.
            if (variation == null || variation.Symbol.Length == 0)
            {
                List<Entity> symbols = new List<Entity>();
                Rectangle r = new Rectangle(1, new Vector3(), 2, 2);
                r.Style = new LineStyle(2, LineStyle.openGLStyles.SOLID);
                symbols.Add(r);
                placeholder = symbols.ToArray();
                if (variation != null) { variation.Symbol = placeholder; }
            }
            // Each call gets a new ID, so repeated calls for one product give distinct
            // definitions.
            BlockDefinition blockDef = variation != null
                ? new BlockDefinition(IdentityManager.GetNewID(), variation.Symbol, variation.Attributes)
                : new BlockDefinition(IdentityManager.GetNewID(), placeholder);
            // Wipeouts are added only for the Plan variation and only for products that ask for
            // one.
            if (this.SymbolType == ProductManager.SymbolVariation.Plan && prd.UseWipeoutPlan)
            {
                AddWipeOut(blockDef);
            }
            // Devices and luminaires get their own system layers; any other type uses the generic
            // products layer.
            switch (prd.Type)
            {
                case Product.ObjectType.Device:
                    blockDef.Layer = (int)LayerManager.SystemLayers.Products_Controls;
                    break;
                case Product.ObjectType.Luminaire:
                    blockDef.Layer = (int)LayerManager.SystemLayers.Products_Luminaires;
                    break;
                default:
                    blockDef.Layer = (int)LayerManager.SystemLayers.Products;
                    break;
            }

            // scale the base symbol of device products
            if (this.SensorPatternMgr.BaseBlkDefScale != 1 && prd.Type == Product.ObjectType.Device)
            {
                // Device symbols are deep-copied before scaling about the origin, so the
                // variation's own entities keep their original size.
                List<Entity> ents = new List<Entity>();
                foreach (Entity e in blockDef.Symbol)
                {
                    var e2 = e.DeepCopy();
                    e2.Scale(new Vector3(), this.SensorPatternMgr.BaseBlkDefScale,this.SensorPatternMgr.BaseBlkDefScale);
                    ents.Add(e2);
                }
                blockDef.Symbol = ents.ToArray();
                var x = blockDef.GetBounds();

            }

            // Registered as the product's base symbol and cached, then reported through TrackAdd
            // when tracking is on.
            this.SensorPatternMgr.AddBaseSymbol(prd.ID, blockDef);
            productBlocks[blockDef.ID] = blockDef;
            TrackAdd(blockDef);
            return blockDef;
        }

        internal static void AddWipeOut(BlockDefinition bd)
        {
            if (bd.Symbol != null)
            {
                // Looks for the largest full-circle arc, one whose angle span is exactly 360. If
                // there is one, a filled copy of that circle is added to the symbol; otherwise a
                // filled rectangle covering the symbol bounds is added.
                double maxRadius = -1;
                Vector3 center = new Vector3();
                for (int i = 0; i < bd.Symbol.Length; i++)
                {
                    if (bd.Symbol.Length >= 1 && bd.Symbol[i] is Arc)
                    {
                        Arc tester = (Arc)bd.Symbol[i];
                        if ((tester.EndAngle - tester.StartAngle) == 360 && tester.Radius > maxRadius)
                        {
                            maxRadius = tester.Radius;
                            center = tester.Basepoint;
                        }
                    }
                }
                if (maxRadius > 0)
                {
                    Arc wo_arc = new Arc(1, center, maxRadius, 0, 360);
                    // Fill and outline use Color.FromArgb(0,0,0,0), which is fully transparent.
                    wo_arc.Fill.Solid = Color.FromArgb(0, 0, 0, 0);
                    wo_arc.Fill.hasFill = true;
                    wo_arc.Color = wo_arc.Fill.Solid;
                    bd.Symbol = SensorPatternManager2.CombineSymbols(bd.Symbol, new Entity[] { wo_arc });
                }
                else
                {
                    // Used only when no full circle was found; a symbol with no bounds gets no
                    // wipeout.
                    Rectangle bounds = bd.GetBounds();
                    if (bounds != null)
                    {
                        Rectangle wo_rect = new Rectangle(1, bounds.Basepoint, bounds.Width, bounds.Length);
                        wo_rect.Fill.Solid = Color.FromArgb(0, 0, 0, 0);
                        wo_rect.Fill.hasFill = true;
                        wo_rect.Color = wo_rect.Fill.Solid;
                        bd.Symbol = SensorPatternManager2.CombineSymbols(bd.Symbol, new Entity[] { wo_rect });
                    }
                }
            }
        }

        public BlockDefinition CreateBlock(Entity[] ents, bool addToBlockList = true)
        {
            // Created on layer 0. When addToBlockList is false the definition is returned without
            // being stored, though TrackAdd still records it.
            BlockDefinition blockDef = new BlockDefinition(IdentityManager.GetNewID(), ents);
            //should not be growing a layer manager unth user decides they need one
            blockDef.Layer = 0;
            if (addToBlockList)
            {
                blocks[blockDef.ID] = blockDef;
            }
            TrackAdd(blockDef);
            return blockDef;
        }




        #endregion


        #region Additional Entity Location Requests

        public BlockInsert AddBlockLocation(Vector3 location, BlockDefinition blockDef)
        {
            // Placed on layer 0 in background, with AddToManager applying the active-layer
            // override as usual.
            BlockInsert newObj = new BlockInsert(IdentityManager.GetNewID(), location,
                blockDef);
            AddToManager(0, newObj, EntityManager.Bucket.Background);
            return (newObj);
        }

        public IEnumerable<IGrouping<int, ProductInsert>> GetProductsGroupedByID()
        {
            // A deferred query: it reads the products dictionary each time it is enumerated, not
            // when this method is called.
            return products.Values.GroupBy(x => x.ProductID);
        }

        public ProductInsert[] GetProductsByProductID(int id)
        {
            // Always returns an array, empty when no insert uses the product.
            return products.Values.Where(x => x.ProductID == id).ToArray();
        }
        

        public Entity[] GetAllEntities()
        {
            // Order is background, products, wires, rooms, blocks, then product blocks.
            List<Entity> all = new List<Entity>();
            all.AddRange(background.Values);
            all.AddRange(products.Values);
            all.AddRange(wires.Values);
            all.AddRange(rooms.Values);
            all.AddRange(blocks.Values);
            all.AddRange(productBlocks.Values);
            return all.ToArray();
        }

        /// <summary>
        /// Classifies image data as larger than lines
        /// </summary>
        /// <returns></returns>
        public Entity[] GetAllEntitiesOrderImages()
        {
            List<Entity> all = new List<Entity>();
            Dictionary<Entity, double> images = new Dictionary<Entity, double>();
            // Image frames in background, and block inserts whose symbol contains an image frame,
            // are sorted out as images by area. Other entities keep dictionary order. Block
            // inserts whose reference or symbol is null appear in neither list.
            foreach (Entity e in background.Values)
            {
                var i = e as ImageFrame;
                if (i == null)
                {
                    var b = e as BlockInsert;
                    if (b == null)
                    {
                        all.Add(e);
                    }
                    else
                    {
                        if (b.BlockReference != null && b.BlockReference.Symbol != null)
                        {
                            // want to add fill only to drawings 
                            // hack - I want size of image not frame
                            double isize = -1;
                            foreach(Entity be in b.BlockReference.Symbol)
                            {
                                var symbolImage = be as ImageFrame;
                                if(symbolImage!=null)
                                {
                                    // Uses the last image frame found in the symbol, scaled once
                                    // by the insert's ShapeScale.
                                    isize = symbolImage.Width * symbolImage.Length * b.ShapeScale;
                                }
                            }
                            if (isize > 0)
                            {
                                images[b] = isize;
                            }
                            else
                            {
                                all.Add(e);
                            }
                        }
                    }
                }
                else
                {
                    double size = i.Width * i.Length;
                    images[i] = size;
                }
            }

            // fake priority queue
            foreach (var v in images.OrderBy(x => x.Value))
            {
                // Each image is inserted at the front in ascending area, so the largest ends up
                // first. Example: areas 50, 200 and 10 give the order 200, 50, 10.
                all.Insert(0, v.Key);
            }

            all.AddRange(products.Values);
            all.AddRange(wires.Values);
            all.AddRange(rooms.Values);
            all.AddRange(blocks.Values);
            all.AddRange(productBlocks.Values);
            return all.ToArray();
        }

        void RemoveNullBlocks()
        {
            // Runs first so inserts with a missing definition are removed before the null checks
            // below.
            RefreshNonProductBlocks();

            List<Entity> nullRefs = new List<Entity>();
            foreach (Entity e in background.Values)
            {
                if (e is BlockInsert)
                {
                    BlockInsert b = (BlockInsert)e;
                    if (b.BlockReference == null || b.BlockReference.Symbol == null)
                    {
                        nullRefs.Add(e);
                        continue;
                    }
                }
            }

            // Definitions whose symbol is null are removed as well as the inserts using them.
            foreach (BlockDefinition b in blocks.Values)
            {
                if (b != null && b.Symbol == null)
                { nullRefs.Add(b); }
            }

            // Removal is by ID through RemoveEntity, so block definitions are found in the blocks
            // bucket.
            RemoveEntities(nullRefs);
        }

        /// <summary>
        /// Returns all entities in the designer that are not marked as hidden, or on a locked layer.  All locations are not
        /// flattened out to a 2D plane.
        /// </summary>
        /// <param name="layers">Used to determine which layers are locked.</param>
        /// <returns></returns>
        public Entity[] GetAllVisibileEnts(LayerManager layers)
        {
            // Runs a pattern sync first, so calling this updates the stored pattern state.
            SyncProductBlocks();

            if (layers == null)
            {
                layers = this.Layers;
            }
            // Blocks are not in this list; they are appended after filtering, whatever their
            // visibility.
            List<Entity> all = new List<Entity>();
            all.AddRange(background.Values);
            all.AddRange(products.Values);
            all.AddRange(wires.Values);
            all.AddRange(rooms.Values);
            List<Entity> visible = new List<Entity>();
            foreach (Entity ent in all)
            {
                // Returns deep copies, so the color overrides below change only the returned
                // entities.
                if (ent.Visible && layers.GetVisibility(ent.Layer))
                {
                    // 1. can't change the entity manager's colors, so the result printed will be a color shifted version, 
                    Entity copy = ent.DeepCopy();
                    Color? layerOverride = layers.GetColorOverride(ent.Layer);
                    if (layerOverride != null)
                    {
                        copy.Color = (Color)layerOverride;
                        if (ent is BlockInsert)
                        {
                            ((BlockInsert)copy).BlockReference.Color = copy.Color;
                        }
                    }
                    // A layer override colors the product, and otherwise it gets Color.Empty. The
                    // copy takes the original's clipping path object.
                    if (ent is ProductInsert)
                    {
                        ProductInsert p = (ProductInsert)ent;
                        ProductInsert np = (ProductInsert)copy;
                        // need to set this to empty isntead of null, otherwise, the whole block ref color will change, causing
                        // a chain reaction and eliminate colors for product labels and such.
                        np.Color = layerOverride != null ? (Color)layerOverride : Color.Empty;
                        np.ClippingPath = p.ClippingPath;
                    }
                    visible.Add(copy);
                }
            }
            //have a requirement for this to be retrieved as this is how drawings exposed to users
            //are able to see drawing definitions for things like the sensors
            visible.AddRange(blocks.Values);
            visible.AddRange(productBlocks.Values);
            return visible.ToArray();
        }
        /// <summary>
        /// Returns only the entities whose flag actually changed.
        /// </summary>
        public Entity[] SetVisibilityState(IList<Entity> ents, bool visible)
        {
            List<Entity> affected = new List<Entity>();
            foreach (Entity e in ents)
            {
                if (e.Visible != visible)
                {
                    e.Visible = visible;
                    affected.Add(e);
                }
            }
            return affected.ToArray();
        }

        //primarily for undoredo
        public static EntityManager CopyEntityManager(EntityManager source, BaseDesigner copyDesigner)
        {
            // A serialize-then-deserialize round trip at the current version produces a detached
            // copy. The product manager is not saved, so it is attached from the target designer.
            EntityManager result = source.byteToObject(source.ToByteArray(CurrentVersion), CurrentVersion);
            result.SetProductManager(copyDesigner.project.ProductSchedule);
            var images = result.GetAllType<ImageFrame>();
            foreach(var i in images)
            {
                // The extension is taken after its leading dot, so "plan.png" becomes
                // CreateResourceFileName("plan", "png").
                string name = copyDesigner.CreateResourceFileName(System.IO.Path.GetFileNameWithoutExtension(i.Filename), System.IO.Path.GetExtension(i.Filename).Split('.')[1]);
                // Images whose file is missing keep their old path; only files that exist are
                // copied and repointed.
                if (File.Exists(i.Filename))
                {
                    File.Copy(i.Filename, name, true);
                    i.Filename = name;
                    if (!string.IsNullOrEmpty(i.SourcePDFFile) && File.Exists(i.SourcePDFFile)) {
                        // The source PDF is copied next to the new image under the image's base
                        // name with a .pdf extension.
                        name = Path.Combine(Path.GetDirectoryName(i.Filename), Path.GetFileNameWithoutExtension(i.Filename) + ".pdf");
                        File.Copy(i.SourcePDFFile, name, true);
                        i.SourcePDFFile = name;
                    }
                }
            }
            return result;
        }



        #endregion

        #region Serializer specific methods

        public static ProtoBuf.Meta.RuntimeTypeModel DefineEntityMetaInfo(ProtoBuf.Meta.RuntimeTypeModel model, int version) {
            // With no model given, the protobuf-net Default model is configured, which is the one
            // the static Serializer uses. Every version number currently maps to MetaInfoVersion1.
            if (model == null) {
                model = ProtoBuf.Meta.RuntimeTypeModel.Default;
            }
            model = MetaInfoVersion1(model);
            return model;
        }

        public static ProtoBuf.Meta.RuntimeTypeModel MetaInfoVersion1(ProtoBuf.Meta.RuntimeTypeModel model) {

            // The Default model is shared across the process, so once Entity is registered later
            // calls return straight away. Field and subtype numbers are the stored format;
            // renumbering one makes existing bytes decode into different members.
            if (!model.IsDefined(typeof(Entity))) {
                MetaType met = model.Add(typeof(Entity), false);
                met.Add(1, "ID");
                met.Add(2, "Visible");
                met.Add(3, "Color");
                met.Add(4, "Layer");
                //colors probably need custom serializers


                model.Add(typeof(Point), false);
                model.Add(typeof(Polyline), false);
                model.Add(typeof(Shape), false);
                // Subtype tags form the inheritance tree on the wire: Point, Polyline and Shape
                // under Entity; Rectangle, Arc, Spline, BlockInsert and BlockDefinition under
                // Shape; Text, ImageFrame and PDF under Rectangle; ProductInsert under
                // BlockInsert; Room under Polyline.
                met.AddSubType(100, typeof(Point));
                met.AddSubType(101, typeof(Polyline));
                met.AddSubType(102, typeof(Shape));

                MetaType mept = model.Add(typeof(Point), false);
                mept.Add(1, "Location");
                mept.Add(2, "Style");
                mept.Add(3, "Size");

                MetaType mepl = model.Add(typeof(Polyline), false);
                mepl.Add(1, "Vertices");
                mepl.Add(2, "Closed");
                mepl.Add(3, "Style");
                mepl.Add(4, "ConnectionID");
                mepl.Add(5, "StartCap");
                mepl.Add(6, "EndCap");

                MetaType mes = model.Add(typeof(Shape), false);
                mes.Add(1, "Basepoint");
                mes.Add(2, "Tilt");
                mes.Add(3, "Orientation");
                mes.Add(4, "ShapeScale");
                mes.Add(5, "Style");
                mes.Add(6, "Fill");
                mes.AddSubType(100, typeof(Rectangle));
                mes.AddSubType(101, typeof(Arc));
                mes.AddSubType(102, typeof(Spline));
                mes.AddSubType(103, typeof(BlockInsert));
                mes.AddSubType(104, typeof(BlockDefinition));

                model.Add(typeof(Rectangle), false);
                model.Add(typeof(Arc), false);
                model.Add(typeof(Spline), false);
                model.Add(typeof(BlockInsert), false);
                model.Add(typeof(ProductInsert), false);
                model.Add(typeof(ImageFrame), false);
                model.Add(typeof(PDF), false);

                MetaType mer = model.Add(typeof(Rectangle), false);
                mer.Add(1, "Width");
                mer.Add(2, "Length");
                mer.AddSubType(100, typeof(Text));
                mer.AddSubType(101, typeof(ImageFrame));
                mer.AddSubType(102, typeof(PDF));

                model.Add(typeof(Text), false);

                MetaType mea = model.Add(typeof(Arc), false);
                mea.Add(1, "Radius");
                mea.Add(2, "StartAngle");
                mea.Add(3, "EndAngle");
                mea.Add(4, "ConnectionID");

                MetaType mespl = model.Add(typeof(Spline), false);
                mespl.Add(1, "Knots");
                mespl.Add(2, "Tension");
                mespl.Add(3, "ControlPoints");
                mespl.Add(4, "Closed");
                mespl.Add(5, "CombinedKnotsCps");
                mespl.Add(6, "ConnectionID");
                mespl.Add(7, "StartCap");
                mespl.Add(8, "EndCap");
                mespl.Add(9, "Breaks");

                MetaType mets = model.Add(typeof(Text), false);
                mets.Add(1, "Font");
                mets.Add(2, "IsScreenLocked");
                mets.Add(3, "HorizontalAlignment");
                mets.Add(4, "VerticalAlignment");
                mets.Add(5, "Rotation");
                mets.Add(6, "Content");
                mets.Add(7, "ConnectionID");
                mets.Add(8, "HasWipeout");

                MetaType mest = model.Add(typeof(ImageFrame), false);
                mest.Add(1, "Filename");
                // Symbol is stored with the image frame.
                mest.Add(2, "Symbol");
                mest.Add(3, "UseTransparency");
                mest.Add(4, "Fade");
                mest.Add(5, "DPI");
                mest.Add(6, "SourcePDFFile");

                MetaType mespdf = model.Add(typeof(PDF), false);
                mespdf.Add(1, "File");
                mespdf.Add(2, "Filename");
                mespdf.Add(3, "PageNumber");

                MetaType mebi = model.Add(typeof(BlockInsert), false);
                mebi.Add(1, "BlockID");
                mebi.Add(2, "Name");
                // Field 3 is skipped here.
                mebi.Add(4, "ClippingPath");
                mebi.AddSubType(101, typeof(ProductInsert));

                MetaType med = model.Add(typeof(BlockDefinition), false);
                med.Add(1, "Symbol");
                med.Add(2, "Attributes");

                MetaType mep = model.Add(typeof(ProductInsert), false);
                mep.Add(1, "ProductID");
                // Only ProductID and Attributes are saved; the block reference is rebuilt by the
                // refresh methods.
                mep.Add(6, "Attributes");

                // Room is registered as a Polyline subtype, so its vertices, closure and
                // ConnectionID come from the Polyline fields.
                mepl.AddSubType(100, typeof(Room));
                model.Add(typeof(Room), false);

                MetaType merm = model.Add(typeof(Room), false);
                merm.Add(1, "Label");
                merm.Add(2, "Description");
                merm.Add(3, "SequenceOfOps");

                MetaType attr = model.Add(typeof(BlockAttribute), false);
                attr.Add(1, "Basepoint");
                attr.Add(2, "Label");
                attr.Add(3, "Value");
                attr.Add(4, "DefaultValue");
                attr.Add(5, "Visible");
                attr.Add(6, "Moveable");
                attr.Add(7, "TextHeight");
                attr.Add(8, "HorizontalAlignment");
                attr.Add(9, "VerticalAlignment");
                attr.Add(10, "Width");
                attr.Add(11, "Alignment");
                attr.Add(12, "Orientation");
                attr.Add(13, "Wipeout");
                attr.Add(14, "UserMoved");



                // Private fields are mapped by name. The product block cache, ID manager, product
                // manager and tracking lists are not listed and so are not saved.
                MetaType EM = model.Add(typeof(EntityManager), false);
                EM.Add(1, "background");
                EM.Add(2, "products");
                EM.Add(3, "wires");
                EM.Add(4, "rooms");
                EM.Add(5, "blocks");
                EM.Add(6, "Layers"); //requires a layer and rooms refresh
                EM.Add(7, "ProductLabelHeight");
                EM.Add(8, "ShowProductLabels");
                EM.Add(9, "SensorPatternMgr");
                EM.Add(10, "ShowProductZoneLabels");
                EM.Add(11, "ShowProductTags");
                EM.Add(12, "RoomLabels");
                EM.Add(13, "ShowProductCatalog"); // added after the introduction of the instance attribute change feature in historical development
                // If you delete this, expected to create a new version type.
                EM.SetCallbacks(null, null, null, "OnDeserialized");

                // Only these three members of the pattern manager are saved.
                MetaType spat = model.Add(typeof(SensorPatternManager2), false);
                spat.Add(1, "PatternsVisible");
                spat.Add(2, "UseRings");
                spat.Add(3, "baseBlkDefScale");

                // System.Drawing types have no protobuf contract, so each is written through the
                // private surrogate structs below.
                model.Add(typeof(System.Drawing.Color), false).SetSurrogate(typeof(ProtoColor));
                model.Add(typeof(System.Drawing.Font), false).SetSurrogate(typeof(ProtoFont));
                model.Add(typeof(System.Drawing.Image), false).SetSurrogate(typeof(ProtoImage));
                MetaType v3 = model.Add(typeof(Vector3), false);
                v3.Add(1, "X");
                v3.Add(2, "Y");
                v3.Add(3, "Z");

                MetaType ls = model.Add(typeof(LineStyle), false);
                ls.Add(1, "Thickness");
                ls.Add(2, "Style");

                MetaType fs = model.Add(typeof(FillStyle), false);
                fs.Add(1, "hasFill");
                fs.Add(2, "Opacity");
                fs.Add(3, "Solid");
                model.Add(typeof(LineCap), false).Add(1, "Style");
                MetaType metlb = model.Add(typeof(LineBreak), false);
                metlb.Add(1, "Time");
                metlb.Add(2, "Width");
                metlb.Add(3, "Segment");

                // Children nests layers recursively, so the whole layer tree is saved.
                MetaType lay = model.Add(typeof(Layer), false);
                lay.Add(1, "ID");
                lay.Add(2, "Name");
                lay.Add(3, "IsSystemLayer");
                lay.Add(4, "colormode");
                lay.Add(5, "mode");
                lay.Add(6, "Color");
                lay.Add(7, "ParentColorLock");
                lay.Add(8, "ParentModeLock");
                lay.Add(9, "Children");
                MetaType laym = model.Add(typeof(LayerManager), false);
                laym.Add(7, "Layers");
                // LayerManager gets its own after-deserialize hook.
                laym.SetCallbacks("", "", "", "OnDeserialized");

                MetaType roommanager = model.Add(typeof(RoomManager), false);
                roommanager.Add(1, "ShowRoomNames");
                roommanager.Add(2, "Lookup");
            }
            return model;
        }

        /// <summary>
        /// FixedSize writes the ARGB value as four bytes. The uint to int cast keeps the bit
        /// pattern, so alpha values of 128 and above survive the round trip.
        /// </summary>
        [ProtoContract]
        private struct ProtoColor
        {
            [ProtoMember(1, DataFormat = DataFormat.FixedSize)]
            public uint argb;
            public static implicit operator Color(ProtoColor c)
            {
                return Color.FromArgb((int)c.argb);
            }
            public static implicit operator ProtoColor(Color c)
            {
                return new ProtoColor { argb = (uint)c.ToArgb() };
            }
        }

        /// <summary>
        /// Only name, style and size are kept.
        /// </summary>
        [ProtoContract]
        private struct ProtoFont
        {
            [ProtoMember(1)]
            public string name;
            [ProtoMember(2)]
            public FontStyle style;
            [ProtoMember(3)]
            public float size;
            public static implicit operator Font(ProtoFont f)
            {
                // An empty name, which a null font produces on save, reads back as 12-point
                // generic sans-serif Regular rather than null.
                return (!string.IsNullOrEmpty(f.name)) ? new Font(f.name,f.size,f.style) : new Font(FontFamily.GenericSansSerif,12,FontStyle.Regular);
            }
            public static implicit operator ProtoFont(Font f)
            {
                return (f!=null)?new ProtoFont {  name = f.Name, style = f.Style, size = f.Size }: new ProtoFont();
            }
        }

        /// <summary>
        /// An image (PDF.File) is stored as PNG bytes; protobuf-net has no serializer for Image.
        /// </summary>
        [ProtoContract]
        private struct ProtoImage
        {
            [ProtoMember(1)]
            public byte[] png;
            public static implicit operator Image(ProtoImage i)
            {
                if (i.png == null) return null;
                // The decoded image is copied into a new Bitmap because GDI+ needs the source
                // stream open for the life of an Image from FromStream, and this stream is
                // disposed here.
                using (MemoryStream ms = new MemoryStream(i.png)) using (Image img = Image.FromStream(ms)) return new Bitmap(img);
            }
            public static implicit operator ProtoImage(Image i)
            {
                if (i == null) return new ProtoImage();
                // A null image writes an empty surrogate, which decodes back to null.
                using (MemoryStream ms = new MemoryStream()) { i.Save(ms, System.Drawing.Imaging.ImageFormat.Png); return new ProtoImage { png = ms.ToArray() }; }
            }
        }

        /// <summary>
        /// Serializes the current instance to a file.
        /// </summary>
        /// <param name="version"></param>
        /// <returns></returns>
        public void SerializeToFile(string path, int version)
        {
            // Overwrites any existing file with the full serialized manager.
            File.WriteAllBytes(path, this.ToByteArray(version));
        }
        /// <summary>
        /// Configures the Default model, then writes this manager with every member numbered in
        /// MetaInfoVersion1.
        /// </summary>
        public byte[] ToByteArray(int version)
        {
            RuntimeTypeModel model = EntityManager.DefineEntityMetaInfo(null, version);
            using (MemoryStream ms = new MemoryStream())
            {
                try {
                    // If serialization throws, the exception is passed on to the caller, so an
                    // empty or partial byte array is never returned.
                    model.Serialize(ms, this);
                }
                catch(Exception) { throw; }

                return ms.ToArray();
            }
        }

        public EntityManager byteToObject(byte[] arr, int version, RuntimeTypeModel existingModel = null)
        {
            ///construction model off version byte[] for backwards compatibility
            RuntimeTypeModel model = EntityManager.DefineEntityMetaInfo(null, version);
            // A new manager is returned and this instance is left unchanged. Any failure,
            // including corrupt bytes, returns null instead of throwing.
            using (MemoryStream ms = new MemoryStream(arr))
            {
                try {
                    // The static Serializer reads with the Default model that DefineEntityMetaInfo
                    // just configured.
                    return Serializer.Deserialize<EntityManager>(ms);
                }
                catch
                {
                    return null;
                }
            }
        }

        public void SerializeEntityToFile(string path, BlockDefinition ent)
        {
            // Writes a single block definition, not the whole manager, using the current version's
            // mapping.
            RuntimeTypeModel model = DefineEntityMetaInfo(null, EntityManager.CurrentVersion);

            using (MemoryStream ms = new MemoryStream())
            {
                try
                {
                    model.Serialize(ms,ent);
                    File.WriteAllBytes(path, ms.ToArray());
                    return;
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        public BlockDefinition byteToEntity(byte[] arr)
        {
            RuntimeTypeModel model = DefineEntityMetaInfo(null, EntityManager.CurrentVersion);

            using (MemoryStream ms = new MemoryStream(arr))
            {
                try
                {
                    // Deserializes into a prepared instance with ID -1. Any stored ID replaces it,
                    // and failure returns null.
                    BlockDefinition bd = new BlockDefinition(-1);
                    return (BlockDefinition)model.Deserialize(ms, bd, typeof(BlockDefinition));
                }
                catch
                {
                    return null;
                }
            }
        }
        #endregion

        #region helper arrays

        /// <summary>
        /// Same five filters as FilterEntSelection's default, but in a different order, and
        /// GetEntities tries filters in array order.
        /// </summary>
        public static SelectionFilter[] GetAllFilters = new SelectionFilter[] { SelectionFilter.Products, SelectionFilter.Background, SelectionFilter.Connections, SelectionFilter.Rooms, SelectionFilter.Images };

        #endregion

        //version control
        public static int CurrentVersion = 1; // update with any new model state

        /// <summary>
        /// AddToManager routes each value to its dictionary. Blocks holds ordinary block
        /// definitions, not product blocks.
        /// </summary>
        public enum Bucket
        { Background, Products, Wires, Rooms, Blocks };

        public enum ObjectSnap
        { EndPoint, Midpoint, Center, Intersection, Perpendicular, Grid };

        /// <summary>
        /// GetEntities matches Products, Connections, Rooms and Background to their dictionaries;
        /// Images checks background for image frames.
        /// </summary>
        public enum SelectionFilter
        {
            Products,
            Background,
            Connections,
            Rooms,
            Images
        };
    }
}
