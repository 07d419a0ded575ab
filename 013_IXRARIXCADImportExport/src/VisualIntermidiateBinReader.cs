/*
 * Imports a binary geometry file into an EntityManager. Read parses the file in a fixed order: two
 * leading integers, a layer table with one level of children, then counted blocks of arcs,
 * circles, polylines and polygons. Each geometry record becomes an entity as soon as it is read.
 * After the file closes, every layer is re-created in the manager, and a map from file layer IDs
 * to the new IDs rewrites each imported entity's layer. The reader methods share one BinaryReader
 * and must run in stream order, because each one consumes exactly its record's bytes.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.CADImportExport
{
    /// <summary>
    /// Members start at 1, so a default (zero) value of this type matches no named member.
    /// </summary>
    public enum enumTextHorizontalMode
    {
        TextAlign = 1,
        TextCenter,
        TextFit,
        TextLeft,
        TextMid,
        TextRight
    }

    public enum enumTextVerticalMode
    {
        TextBase = 1,
        TextBottom,
        TextTop,
        TextVerticalMid
    }

    public enum enumXREFStatus
    {
        FileNotFound = 1,
        NotAnXref,
        Resolved,
        Unloaded,
        Unreferenced,
        Unresolved
    }

    public class VisualIntermidiateBinReader
    {
        private string filePath;
        private EntityManager entMgr;
        /// <summary>
        /// When true, layerOverride is passed to the entity factory instead of each record's own
        /// layer ID.
        /// </summary>
        private bool ignoreLayer;
        private int layerOverride;
        /// <summary>
        /// Holds the top-level layers parsed from the file, with their children attached; after
        /// parsing they are used to create the manager's layers.
        /// </summary>
        private List<Layer> importedLayers;
        /// <summary>
        /// Holds the entities created during parsing, in file order; this list is also what Read
        /// returns. Neither this list nor importedLayers is cleared, so a second call to Read
        /// appends to both.
        /// </summary>
        private List<Entity> importEnts;

        public VisualIntermidiateBinReader(string file, IXRARIX.BaseDesigner.EntityManager.EntityManager entityManager) {
            filePath = file;
            entMgr = entityManager;
            importedLayers = new List<Layer>();
            importEnts = new List<Entity>();
        }

        public List<Entity> Read() {
            // A missing file skips all parsing and returns the empty list created in the
            // constructor.
            if (File.Exists(filePath)) {
                using (BinaryReader reader = new BinaryReader(File.Open(filePath, FileMode.Open, FileAccess.Read))) {
                    // Two leading integers are consumed to reach the layer count; their values do
                    // not affect any later parsing.
                    var version = reader.ReadInt32();
                    var version1 = reader.ReadInt32();

                    //Layers
                    var layerCount = reader.ReadInt32();
                    // Each layer record is followed by a child count and that many child layer
                    // records. Children carry no child count of their own, so nesting is only one
                    // level deep.
                    for (var i = 0; i < layerCount; i++) {
                        var layer = readLayer(reader);
                        importedLayers.Add(layer);
                        var childCount = reader.ReadInt32();
                        for (var j = 0; j < childCount; j++) {
                            var childLayer = readLayer(reader);
                            layer.AddChild(childLayer);
                        }
                    }

                    //Arc
                    var arcCount = reader.ReadInt32();
                    // Section order is fixed: arcs, circles, polylines, polygons, each preceded by
                    // its own int32 count. A count of zero moves straight on to the next section.
                    for (var i = 0; i < arcCount; i++) {
                        readArc(reader);
                    }

                    //Circle
                    var circleCount = reader.ReadInt32();
                    for (var i = 0; i < circleCount; i++) {
                        readCircle(reader);
                    }

                    //Polyline
                    var pLineCount = reader.ReadInt32();
                    for (var i = 0; i < pLineCount; i++) {
                        readPolyline(reader);
                    }

                    //Polygon
                    var pgonCount = reader.ReadInt32();
                    for (var i = 0; i < pgonCount; i++) {
                        readPolygon(reader);
                    }
                }

                // Runs after the reader is disposed. Maps each file layer ID to the ID the manager
                // assigns; for example, file layer 7 re-created as manager layer 12 gives
                // layerMap[7] = 12.
                var layerMap = new Dictionary<int, int>();
                foreach (var system_Layer in importedLayers) {
                    var nLayer = entMgr.Layers.AddLayer(
                        system_Layer.Name,
                        system_Layer.Color,
                        system_Layer.ColorMode,
                        system_Layer.Mode,
                        null);

                    // The check is made on the layer the manager returns, so the suffix is added
                    // after creation, and only top-level layers can get it.
                    if (nLayer.Name == "System Layers") {
                        nLayer.Name += " (Visual)";
                    }
                    layerMap[system_Layer.ID] = nLayer.ID;
                    if (system_Layer.HasChildren) {
                        foreach (var child in system_Layer.GetChildren) {
                            // Children are added with the newly created parent, which rebuilds the
                            // file's layer hierarchy inside the manager.
                            var chNlayer = entMgr.Layers.AddLayer(
                                child.Name, 
                                child.Color,
                                child.ColorMode,
                                child.Mode,
                                nLayer);
                                layerMap[child.ID] = chNlayer.ID;
                        }
                    }
                }

                // At this point entities still carry file layer IDs, and each one is swapped for
                // its manager ID. Every such ID must be a key in layerMap, since the dictionary
                // indexer throws KeyNotFoundException otherwise.
                var elements = importEnts.GroupBy(x => x.Layer);
                foreach (var item in elements) {
                    foreach (var entity in item) {
                        entity.Layer = layerMap[item.Key];
                    }
                }
            }
            return importEnts;
        }

        /// <summary>
        /// Reads 12 bytes: three single-precision floats, taken as X, Y and Z.
        /// </summary>
        public Vector3 readCoord(BinaryReader br) {
            return new Vector3(br.ReadSingle(), br.ReadSingle(), br.ReadSingle());
        }

        /// <summary>
        /// Reads an int32 length followed by that many characters. ReadChars counts characters, not
        /// bytes, and decodes with the reader's encoding (UTF-8 by default); a length of 0 yields
        /// an empty string.
        /// </summary>
        public string readRLEChars(BinaryReader br) {
            var length = br.ReadInt32();
            return new string(br.ReadChars(length));
        }

        /// <summary>
        /// Reads an int32 count, then that many coordinates; a count of 0 gives an empty array.
        /// </summary>
        public Vector3[] readPoly(BinaryReader br) {
            var count = br.ReadInt32();
            var pts = new Vector3[count];
            for (var j = 0; j < count; j++) {
                pts[j] = readCoord(br);
            }

            return pts;
        }

        /// <summary>
        /// The layer record is laid out as an int32 ID, a length-prefixed name, an int32 color,
        /// then two int32 mode flags.
        /// </summary>
        public Layer readLayer(BinaryReader br) {
            var ID = br.ReadInt32();
            var Name = readRLEChars(br);
            var col = br.ReadInt32();
            var ColorMode = Layer.ColorModes.ByLayer;
            var color = Color.Black;

            // A color of -1 leaves the layer black, and any other value is decoded as a Win32
            // color. ColorMode ends up as ByLayer in both branches.
            if (col == -1) {
                ColorMode = Layer.ColorModes.ByLayer;
            } else {
                color = ReadColor(col);
            }

            var mode = readLayerMode(br);
            return new Layer(ID, Name, color, ColorMode, mode, false);
        }

        /// <summary>
        /// A frozen (flag zero) or invisible layer comes back Hidden. Any non-zero value counts as set.
        /// </summary>
        public Layer.Modes readLayerMode(BinaryReader br) {
            // Both flags are read before either is tested, so the stream always advances eight
            // bytes whichever value is returned.
            var isFrozen = br.ReadInt32();
            var isVisible = br.ReadInt32();

            if (isFrozen == 0)
                return Layer.Modes.Hidden;

            if (isVisible == 0)
                return Layer.Modes.Hidden;

            return Layer.Modes.Editable;
        }

        /// <summary>
        /// The record holds an int32 layer, an int32 Win32 color, an int32 line width and an int32
        /// line style, followed by three coordinates and a point list. CreateLine receives only the
        /// point list, so the arc is imported as a polyline through those points.
        /// </summary>
        public void readArc(BinaryReader br) {
            var layer = br.ReadInt32();
            var color = ReadColor(br.ReadInt32());
            var lw = br.ReadInt32();

            var ls = readLineStyle(br);
            readCoord(br);
            var center = readCoord(br);
            var extent = readCoord(br);
            var points = readPoly(br);
            var e = entMgr.CreateLine(points, color, new LineStyle(lw, ls), ignoreLayer ? layerOverride : layer);
            importEnts.Add(e);
        }

        /// <summary>
        /// The record holds layer, color, width and style ints, followed by a center, an extent
        /// point and a third coordinate, which is read only to advance the stream.
        /// </summary>
        public void readCircle(BinaryReader br) {
            var layer = br.ReadInt32();
            var color = ReadColor(br.ReadInt32());
            var lw = br.ReadInt32();
            var ls = readLineStyle(br);
            var center = readCoord(br);
            var extent = readCoord(br);
            readCoord(br);

            // The radius is the distance from the center to the extent point. For example, center
            // (1,1,0) with extent (4,5,0) gives a difference of (3,4,0), a magnitude of 5, and a
            // full 0 to 360 degree arc.
            var dir = extent - center;
            var e = entMgr.CreateArc(center, dir.Magnitude, 0.0, 360.0, color, new LineStyle(lw, ls), ignoreLayer ? layerOverride : layer);
            importEnts.Add(e);
        }

        public void readPolyline(BinaryReader br) {
            var layer = br.ReadInt32();
            var color = ReadColor(br.ReadInt32());
            var lw = br.ReadInt32();
            var ls = readLineStyle(br);

            var points = readPoly(br);
            var e = entMgr.CreateLine(points, color, new LineStyle(lw, ls), ignoreLayer ? layerOverride : layer);
            importEnts.Add(e);
        }

        /// <summary>
        /// Uses the same layout as a polyline. The only difference is that the created entity is
        /// marked Closed after it is added to the result list.
        /// </summary>
        public void readPolygon(BinaryReader br) {
            var layer = br.ReadInt32();
            var color = ReadColor(br.ReadInt32());
            var lw = br.ReadInt32();
            var ls = readLineStyle(br);

            var points = readPoly(br);
            var e = entMgr.CreateLine(points, color, new LineStyle(lw, ls), ignoreLayer ? layerOverride : layer);
            importEnts.Add(e);
            e.Closed = true;
        }

        /// <summary>
        /// The raw int32 is cast without any range check, so a value outside the enum's defined
        /// members passes through unchanged.
        /// </summary>
        public LineStyle.openGLStyles readLineStyle(BinaryReader br) {
            return (LineStyle.openGLStyles)br.ReadInt32();
        }

        /// <summary>
        /// FromWin32 treats the int as 0x00BBGGRR, with red in the low byte: 255 gives pure red and
        /// 0xFF0000 gives pure blue.
        /// </summary>
        public Color ReadColor(int color) {
            return ColorTranslator.FromWin32(color);
        }
    }

    /// <summary>
    /// These are public-field value holders; nothing in these structs validates or links their
    /// fields.
    /// </summary>
    public struct ArcStruct {
        public Vector3 Center;
        public double EndAngle;
        public Vector3 Normal;
        public double Radius;
        public double StartAngle;
        public double Thickness;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct CircleStruct {
        public Vector3 Center;
        public double Circumference;
        public Vector3 Normal;
        public double Radius;
        public double Thickness;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct CoordinateSystem3D {
        public Vector3 XAxis;
        public Vector3 YAxis;
        public Vector3 ZAxis;
    }

    public struct DBTextStruct {
        public Vector3 AlignmentPoint;
        public double Height;
        public int HorizontalMode;
        public int IsDefaultAlignment;
        public int IsMirrorX;
        public int IsMirrorY;
        public int Justify;
        public Vector3 Normal;
        public double Oblique;
        public Vector3 Position;
        public double Rotation;
        public string TextString;
        public double Thickness;
        public int VerticalMode;
        public double WidthFactor;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
        public double Width;
    }

    public struct EllipseStruct {
        public Vector3 Center;
        public double EndAngle;
        public Vector3 Normal;
        public double RadiusRatio;
        public double StartAngle;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct EntColorProperties {
        public int Blue;
        public int Green;
        public int Red;
        public int IsByBlock;
        public int IsByColor;
        public int IsByLayer;
        public int TrueColor;
    }

    public struct EntProperties {
        public string BlockName;
        public long BlockID;
        public string Layer;
        public int LayerID;
        public string Linetype;
        public long LinetypeID;
        public int LineWeight;
        public int Visible;
    }

    /// <summary>
    /// NumberVertices is stored separately from Vertex, so nothing keeps it equal to Vertex.Length;
    /// the same holds for the count fields in the polyline and solid structs below.
    /// </summary>
    public struct FaceStruct {
        public int NumberVertices;
        public Vector3[] Vertex;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct FaceVertex {
        public Vector3 Position;
        public bool IsEdgeVisible;
    }

    public struct LineStruct {
        public Vector3 EndPoint;
        public Vector3 Normal;
        public Vector3 StartPoint;
        public double Thickness;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct MTextStruct {
        public double ActualHeight;
        public double ActualWidth;
        public int Attachment;
        public Vector3 Direction;
        public int FlowDirection;
        public double Height;
        public double LineSpacingFactor;
        public int LineSpacingStyle;
        public Vector3 Location;
        public Vector3 Normal;
        public double Rotation;
        public string Text;
        public double TextHeight;
        public double Width;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct Polyline3DStruct {
        public int Closed;
        public int PolyType;
        public Vector3 Normal;
        public int NumberVertices;
        public double Thickness;
        public Vector3[] Vertex;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct PolylineVertex {
        public Vector3 Position;
        public int VertexType;
    }

    public struct Solid3DFaceStruct {
        public Vector3 Normal;
        public int NumberVertices;
        public FaceVertex[] Vertex;
    }

    public struct Solid3DStruct {
        public int NumberFaces;
        public Solid3DFaceStruct[] Face;
        public int SolidType;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    public struct Vector3D {
        public double X;
        public double Y;
        public double Z;
        public Vector3 XAxis;
        public Vector3 YAxis;
        public Vector3 ZAxis;
    }

    /// <summary>
    /// A default instance has XREFStatus 0, which matches no enumXREFStatus member because that
    /// enum starts at 1.
    /// </summary>
    public struct XREFStruct {
        public XREFTransform BlockTransform;
        public bool IsDynamicBlock;
        public bool IsFromExternalReference;
        public bool IsFromOverlayReference;
        public bool IsLayout;
        public string Name;
        public Vector3 Normal;
        public string PathName;
        public Vector3 Position;
        public double Rotation;
        public Vector3 ScaleFactors;
        public double UnitFactor;
        public enumXREFStatus XREFStatus;
        public EntColorProperties EntColor;
        public EntProperties EntProperties;
    }

    /// <summary>
    /// Carries the normal, translation and axis set stored as XREFStruct.BlockTransform.
    /// </summary>
    public struct XREFTransform {
        public Vector3 Normal;
        public Vector3 Translation;
        public CoordinateSystem3D CoordinateSystem;
    }
}
