/*
 * Reads a binary geometry file exported by Visual and turns its contents into entities, layers and
 * luminaire products of the current project. Read walks the stream in one fixed order, and every
 * record reader must consume exactly its bytes, since there are no offsets or markers to resync
 * on: layers first, then arcs, circles, polylines, polygons, text, room solids, luminaire types
 * and luminaire locations. Layers are read before any entity so the root layer ID is known when
 * entity layer IDs are resolved. Luminaire types must be read before locations, because locations
 * look their products up in a dictionary that readLumType fills. After the stream is closed, the
 * imported layer tree is recreated under a new layer, and every collected entity is moved onto the
 * new layer IDs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;
using Drawing = System.Drawing;
using Text = IXRARIX.BaseDesigner.Drawing.Text;
using Arc = IXRARIX.BaseDesigner.Drawing.Arc;

namespace IXRARIX.CADImportExport
{
    // ReSharper disable once InconsistentNaming
    public class VisualBinReader
    {
        /// <summary>
        /// Also used as the folder in which child photo files named in the stream are looked up.
        /// </summary>
        private string scratchFolderPath;
        private string filePath;
        private EntityManager entMgr;
        private Project.Project mProject;
        private bool ignoreLayer;
        private int layerOverride;
        /// <summary>
        /// ID of the first top-level layer in the stream; ReadVisualLayer substitutes it for a
        /// stored layer ID of 0.
        /// </summary>
        private int mVisualRootLayerID;
        /// <summary>
        /// Holds only top-level layers; nested layers are reachable through each layer's children.
        /// </summary>
        private List<Layer> importedLayers;
        /// <summary>
        /// Collects every entity the readers create; Read remaps their layer IDs and returns this
        /// list.
        /// </summary>
        private List<Entity> importEnts;
        /// <summary>
        /// Maps keys built by GetSourceTypeIdentifierString ("typeIndex-childIndex") to the
        /// scheduled products created for luminaire types.
        /// </summary>
        private Dictionary<string, Product> vslSourceTypeIDtoNewID = new Dictionary<string, Product>();

        public VisualBinReader(string scratchFolder, string geomFileName, EntityManager entityManager, Project.Project project)
        {
            scratchFolderPath = scratchFolder;
            // Plain string concatenation, so the folder must already end with a path separator for
            // this to name a file inside it.
            filePath = scratchFolder + geomFileName;
            entMgr = entityManager;
            mProject = project;
            importedLayers = new List<Layer>();
            importEnts = new List<Entity>();
        }

        public List<Entity> Read()
        {
            // If the file does not exist, nothing is read and the empty list from the constructor
            // is returned.
            if (File.Exists(this.filePath))
            {
                using (var br = new BinaryReader(File.Open(this.filePath, FileMode.Open)))
                {
                    // Load version info
                    BinaryFileReader.ReadLong(br);
                    // The two version values are read only to advance the stream; they are not
                    // checked.
                    BinaryFileReader.ReadLong(br);

                    // Load layers
                    int importedLayerCount = BinaryFileReader.ReadLong(br);
                    // Each readLayer call also consumes that layer's nested children, so this
                    // count covers top-level layers only.
                    for (int l = 0; l < importedLayerCount; l++)
                    {
                        var layer = readLayer(br);
                        this.importedLayers.Add(layer);

                        // The "Root" layer, exported by Visual.  Generally, this is where
                        // all of the original data is layed-out, and will be "Layer 0"
                        if (l == 0)
                            this.mVisualRootLayerID = layer.ID;
                    }

                    // Load Arcs
                    int arcCount = BinaryFileReader.ReadLong(br);
                    // The remaining sections must stay in this order, since each count is read
                    // straight after the previous section's last record.
                    for (int l = 0; l < arcCount; l++)
                        readArc(br);

                    // Load Circles
                    int circleCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < circleCount; l++)
                        readCircle(br);

                    // Load Polylines
                    int polylineCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < polylineCount; l++)
                        readPolyline(br);

                    // Load Polygons
                    int polygonCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < polygonCount; l++)
                        readPolygon(br);

                    // Load Text
                    int textCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < textCount; l++)
                        readText(br);

                    // Load Room Solids
                    int roomCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < roomCount; l++)
                        readSolid(br);

                    // Load Lighting Types
                    int luminaireTypeCount = BinaryFileReader.ReadLong(br);
                    // Type indices start at 1 here, matching the 1-based type index that
                    // readLuminaire reads from each location record.
                    for (int l = 1; l <= luminaireTypeCount; l++)
                        readLumType(br, l);

                    // Load Lighting Locations
                    int luminaireCount = BinaryFileReader.ReadLong(br);
                    for (int l = 0; l < luminaireCount; l++)
                        readLuminaire(br);
                }

                // Maps each Visual layer ID, at any depth, to the ID of the layer created for it
                // in the entity manager.
                Dictionary<int, int> convertedLayerIDs = new Dictionary<int, int>();

                // All imported layers are nested under this one new parent layer.
                Layer visualLayer = entMgr.Layers.AddLayer("Visual File", Drawing.Color.Black, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
                foreach (var l in this.importedLayers)
                {
                    // Add the layer
                    var appLayer = entMgr.Layers.AddLayer(l.Name, l.Color, l.ColorMode, l.Mode, visualLayer);
                    convertedLayerIDs[l.ID] = appLayer.ID;

                    // Add child layers
                    if (l.HasChildren)
                    {
                        // Direct children are added here; addChildLayers then recurses for deeper
                        // levels, so the whole tree keeps its shape.
                        foreach (var cl in l.GetChildren)
                        {
                            var childLayer = entMgr.Layers.AddLayer(cl.Name, cl.Color, cl.ColorMode, cl.Mode, appLayer);
                            convertedLayerIDs[cl.ID] = childLayer.ID;
                            addChildLayers(cl, childLayer, convertedLayerIDs);
                        }
                    }
                }

                // Switch out all the Entity layers to the right ones
                foreach (IGrouping<int, Entity> layerGroup in importEnts.GroupBy(x => x.Layer))
                {
                    // An entity whose layer ID is not in the map makes this indexer throw
                    // KeyNotFoundException; that can happen when an entity names a layer ID not
                    // declared in the layer section.
                    foreach (Entity e in layerGroup)
                    {
                        e.Layer = convertedLayerIDs[layerGroup.Key];
                    }
                }
            }

            // Luminaire types and locations are not in this list: types go to the product schedule
            // and instances go through AddProductLocation.
            return importEnts;
        }

        /// <summary>
        /// Depth-first recursion that mirrors parent's child tree under appParent and records each
        /// old-to-new ID pair; a layer without children ends the recursion.
        /// </summary>
        private void addChildLayers(Layer parent, Layer appParent, Dictionary<int, int> convertedLayerIDs)
        {
            if (!parent.HasChildren)
                return;

            foreach (var cl in parent.GetChildren)
            {
                var childLayer = entMgr.Layers.AddLayer(cl.Name, cl.Color, cl.ColorMode, cl.Mode, appParent);
                convertedLayerIDs[cl.ID] = childLayer.ID;
                addChildLayers(cl, childLayer, convertedLayerIDs);
            }
        }

        /// <summary>
        /// Reads one layer record and, recursively, its children, which follow it directly in the
        /// stream. The color and mode fields decide how the layer is displayed, and a ByLayer mode
        /// that ends up with no children is changed to Editable.
        /// </summary>
        private Layer readLayer(BinaryReader br)
        {
            int visualID = BinaryFileReader.ReadLong(br);
            string layerName = BinaryFileReader.ReadRLEChars(br);
            int visualColor = BinaryFileReader.ReadLong(br);
            Layer.ColorModes colorMode = Layer.ColorModes.ByLayer;

            // For whatever reason, -1 equals "By Layer" in Visual
            // SPECRA equivalent LayerColorMode = 0
            Drawing.Color layerColor = Drawing.Color.Black;
            // A stored color of -1 leaves the color black and switches the color mode to ByEntity;
            // any other value is read as a Win32 color.
            if (visualColor == -1)
            {
                colorMode = Layer.ColorModes.ByEntity;
            }
            else
            {
                layerColor = ReadColor(visualColor);
            }

            Layer.Modes layerMode = readLayerMode(br);
            Layer l = new Layer(visualID, layerName, layerColor, colorMode, layerMode);

            // Layer children
            int childCount = BinaryFileReader.ReadLong(br);
            // Children are nested inline, so each recursive call must consume a full subtree
            // before the next sibling is read.
            for (int c = 0; c < childCount; c++)
            {
                Layer childLayer = readLayer(br);
                l.AddChild(childLayer);
            }

            // We select "Parent Only" for the layer mode, based on if 
            // Visual think it has children, but if we need to change it
            // based on reality
            if (!l.HasChildren && l.Mode == Layer.Modes.ByLayer)
                l.Mode = Layer.Modes.Editable;

            return l;
        }

        /// <summary>
        /// Reads two flags and picks a mode. A zero in either gives Hidden, then -1 in the first
        /// gives ByLayer, and anything else gives Editable. For example on=-1, visible=1 gives
        /// ByLayer; on=-1, visible=0 gives Hidden; on=1, visible=-1 gives Editable.
        /// </summary>
        private Layer.Modes readLayerMode(BinaryReader br)
        {
            int layerOn = BinaryFileReader.ReadLong(br);
            int layerVisible = BinaryFileReader.ReadLong(br);
            if (layerOn == 0)
                return Layer.Modes.Hidden;

            // Checked before the -1 test, so a hidden flag wins over ByLayer.
            if (layerVisible == 0)
                return Layer.Modes.Hidden;

            if (layerOn == -1)
                return Layer.Modes.ByLayer;

            return Layer.Modes.Editable;
        }

        /// <summary>
        /// The arc is rebuilt from its vertex list as a polyline; its location and orientation
        /// vectors are read only to keep the stream aligned.
        /// </summary>
        private void readArc(BinaryReader br)
        {
            int layer = this.ReadVisualLayer(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));	// 4
            int lineWeightMode = BinaryFileReader.ReadLong(br);
            var lineStyleVisual = readLineStyle(br);
            _ = BinaryFileReader.Read3DFromSingle(br);                      // 12, Location
            _ = BinaryFileReader.Read3DFromSingle(br);                      // 12, OrientAt
            _ = BinaryFileReader.Read3DFromSingle(br);                      // 12, OrientUp

            // Every entity reader uses the same line style pair: a line weight mode value followed
            // by a style code from readLineStyle.
            Vector3[] vertices = BinaryFileReader.readPolylineVerts(br);
            Polyline pl = entMgr.CreateLine(vertices, layerColor, new LineStyle(lineWeightMode, lineStyleVisual));
            pl.Layer = ignoreLayer ? layerOverride : layer;

            importEnts.Add(pl);
        }

        private void readCircle(BinaryReader br)
        {
            int layer = ReadVisualLayer(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));	// 4
            // SPECRA equivalent in ENTITY class Line Weight Mode
            int lineWeightMode = BinaryFileReader.ReadLong(br);
            var lineStyleVisual = readLineStyle(br);
            var pos = BinaryFileReader.Read3DFromSingle(br);                  // 12
            var around = BinaryFileReader.Read3DFromSingle(br);                   // 12
            _ = BinaryFileReader.Read3DFromSingle(br);                      // 12, Normal
            // The radius is the distance from the centre to the second point; for example a centre
            // at (0,0,0) and a point at (3,4,0) give 5, drawn as a full 0 to 360 degree arc.
            var radVec = around - pos;

            Arc c = entMgr.CreateArc(pos, radVec.Magnitude, 0, 360, layerColor, new LineStyle(lineWeightMode, lineStyleVisual));
            c.Layer = ignoreLayer ? layerOverride : layer;

            importEnts.Add(c);
        }

        private void readPolyline(BinaryReader br)
        {
            int layer = ReadVisualLayer(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));	// 4
            int lineWeightMode = BinaryFileReader.ReadLong(br);
            var lineStyleVisual = readLineStyle(br);

            Vector3[] vertices = BinaryFileReader.readPolylineVerts(br);
            Polyline pl = entMgr.CreateLine(vertices, layerColor, new LineStyle(lineWeightMode, lineStyleVisual));
            pl.Layer = ignoreLayer ? layerOverride : layer;

            importEnts.Add(pl);
        }

        /// <summary>
        /// Same record layout as a polyline, except the vertices come from readPolygonVerts and the
        /// result is marked closed.
        /// </summary>
        private void readPolygon(BinaryReader br)
        {
            int layer = ReadVisualLayer(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));	// 4
            int lineWeightMode = BinaryFileReader.ReadLong(br);
            var lineStyleVisual = readLineStyle(br);
            Vector3[] vertices = BinaryFileReader.readPolygonVerts(br);

            Polyline pl = entMgr.CreateLine(vertices, layerColor, new LineStyle(lineWeightMode, lineStyleVisual));
            pl.Layer = ignoreLayer ? layerOverride : layer;
            pl.Closed = true;

            importEnts.Add(pl);
        }

        /// <summary>
        /// Reads a text record, converts its alignments and orientation, and keeps the text only
        /// when its font size is positive. All fields, including the unused second single, are read
        /// whatever the font size, so the stream stays aligned.
        /// </summary>
        private void readText(BinaryReader br)
        {
            int layer = this.ReadVisualLayer(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br)); 	// 4
            string mainText = BinaryFileReader.ReadRLEChars(br);
            string fontName = BinaryFileReader.ReadRLEChars(br);
            float fontSize = BinaryFileReader.ReadSingle(br); 						// 4
            _ = BinaryFileReader.ReadSingle(br); 										// 4
            int hAlign = BinaryFileReader.ReadLong(br);  							// 4
            int vAlign = BinaryFileReader.ReadLong(br);							// 4
            var textLoc = BinaryFileReader.Read3DFromSingle(br);						// 12

            // Called base dir. and normal dir. in VisualTools
            var up = BinaryFileReader.Read3DFromSingle(br);							// 12
            var over = BinaryFileReader.Read3DFromSingle(br);							// 12

            // Create a Text object
            Text txt = entMgr.CreateText(textLoc, mainText, layerColor);
            // The text object is created before the font size test, but one with size 0 or less is
            // never added to importEnts, so it is neither returned nor remapped.
            txt.Layer = ignoreLayer ? layerOverride : layer;
            txt.HorizontalAlignment = ConvertVslHJust(hAlign);
            txt.VerticalAlignment = ConvertVslVJust(vAlign);
            txt.Color = layerColor;

            if (fontSize > 0)
            {
                // SPECRA based; only make text if font size > 0
                txt.Font = new Drawing.Font(fontName, fontSize);
                // The rotation uses up, the cross product of over and up, and over as its three
                // axes.
                txt.RotationMaxtrix = new OrientationMatrix(up, Vector3.CrossProduct(over, up), over);
                importEnts.Add(txt);
            }
        }

        /// <summary>
        /// Reads a room record and its polygons. Each polygon's access string decides whether it
        /// becomes a Room or a closed outline, both with line weight 2 and a solid style.
        /// </summary>
        private void readSolid(BinaryReader br)
        {
            _ = BinaryFileReader.ReadLong(br);				// 4
            int layer = ReadVisualLayer(br);
            _ = ReadBool(BinaryFileReader.ReadLong(br));
            var roomName = "Visual Room: " + BinaryFileReader.ReadRLEChars(br);
            _ = ReadBool(BinaryFileReader.ReadBoolean(br));

            int numPolys = BinaryFileReader.ReadLong(br);
            for (int i = 0; i < numPolys; i++)
            {
                BinaryFileReader.ReadLong(br);
                string access = BinaryFileReader.ReadRLEChars(br);
                Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));
                Vector3[] vertices = BinaryFileReader.readPolygonVerts(br);

                // The comparison is exact and case-sensitive, so only the access string "Floor"
                // produces a Room.
                if (access == "Floor")
                {
                    // Room Solids
                    Room r = entMgr.CreateRoom(vertices, roomName, layerColor, new LineStyle(2, LineStyle.openGLStyles.SOLID));
                    r.Layer = ignoreLayer ? layerOverride : layer;
                    importEnts.Add(r);
                }
                else
                {
                    Polyline pl = entMgr.CreateLine(vertices, layerColor, new LineStyle(2, LineStyle.openGLStyles.SOLID));
                    pl.Layer = ignoreLayer ? layerOverride : layer;
                    pl.Closed = true;
                    importEnts.Add(pl);
                }
            }
        }

        /// <summary>
        /// Reads one group of luminaire instances of a single type. The group orientation (up, oa,
        /// oup) is combined with each instance's own orientation.
        /// </summary>
        private void readLuminaire(BinaryReader br)
        {
            _ = BinaryFileReader.ReadLong(br);										// 4, unused
            _ = ReadVisualLayer(br);
            _ = ReadBool(BinaryFileReader.ReadLong(br));							// 4
            int lumTypeIndex = BinaryFileReader.ReadLong(br);
            _ = BinaryFileReader.ReadRLEChars(br);
            _ = BinaryFileReader.ReadLong(br);
            _ = BinaryFileReader.Read3DFromSingle(br);
            _ = BinaryFileReader.ReadSingle(br);
            var up = BinaryFileReader.Read3DFromSingle(br);
            var oa = BinaryFileReader.Read3DFromSingle(br);
            var oup = BinaryFileReader.Read3DFromSingle(br);

            int sensorCount = BinaryFileReader.ReadLong(br);						// 4
            // Instance i is looked up under the key "typeIndex-i". A single-product type only has
            // the key "-1", so only its first instance resolves. A parent type with 3 children has
            // keys "-1" to "-3", so instances map to children in order. A missing key throws
            // KeyNotFoundException.
            for (int i = 1; i <= sensorCount; i++)
            {
                var instLoc = BinaryFileReader.Read3DFromSingle(br);
                var instUp = BinaryFileReader.Read3DFromSingle(br);
                var instOa = BinaryFileReader.Read3DFromSingle(br);
                var instOUp = BinaryFileReader.Read3DFromSingle(br);
                _ = ReadBool(BinaryFileReader.ReadLong(br));			// 4

                // Create instance at "instLoc", using the type referenced by "lumTypeIndex"
                var prod = vslSourceTypeIDtoNewID[GetSourceTypeIdentifierString(lumTypeIndex, i)];

                var loc = entMgr.AddProductLocation(instLoc, prod);
                // The group matrix comes first and the instance matrix second in the
                // multiplication.
                loc.RotationMaxtrix = Shape.OrientationMatrixMultiply(
                    new OrientationMatrix(up, oa, oup),
                    new OrientationMatrix(instUp, instOa, instOUp));
            }
        }

        /// <summary>
        /// Reads one luminaire type and its child records, adding scheduled products and
        /// registering them under keys built from stIndex. A type with more than one child gets a
        /// parent product plus one child product each. Otherwise the single child's data, if
        /// present, is written onto the one product.
        /// </summary>
        private void readLumType(BinaryReader br, int stIndex)
        {
            int visualID = BinaryFileReader.ReadLong(br);
            _ = BinaryFileReader.ReadRLEChars(br);
            Drawing.Color layerColor = ReadColor(BinaryFileReader.ReadLong(br));
            _ = BinaryFileReader.ReadSingle(br);	// not used in VisualTools
            bool hasPole = ReadBool(BinaryFileReader.ReadLong(br));

            string name = BinaryFileReader.ReadRLEChars(br);
            string catalog = BinaryFileReader.ReadRLEChars(br);
            string shortDescription = BinaryFileReader.ReadRLEChars(br);
            _ = BinaryFileReader.ReadRLEChars(br);
            string manufacturer = BinaryFileReader.ReadRLEChars(br);
            int qtyChildren = BinaryFileReader.ReadLong(br);
            // With 0 or 1 children the type is not a parent; with 0 children the loop below is
            // skipped and the product has no model or photo.
            bool isParentProduct = qtyChildren > 1;

            // Create a product for this "parent only" product
            Product parentLumType = new Product(0, Product.ObjectType.Luminaire, name);
            parentLumType.Catalog = catalog;
            parentLumType.ShortDescription = shortDescription;
            parentLumType.Manufacturer = manufacturer;
            LuminaireProperties lProp = parentLumType.SetLuminaireProperties();
            lProp.VisualID = visualID;
            lProp.HasPole = hasPole;
            lProp.IsParent = isParentProduct;
            // The object returned by the schedule replaces the local one, so later ID reads and
            // property changes use the scheduled instance.
            parentLumType = mProject.ProductSchedule.AddNewScheduleItem(parentLumType);

            // A parent registers under "stIndex-0", which no location loop index reaches; a single
            // product registers under "stIndex-1". For example, type 2 with 3 children adds "2-0",
            // then "2-1", "2-2" and "2-3" below.
            vslSourceTypeIDtoNewID.Add(GetSourceTypeIdentifierString(stIndex, (isParentProduct) ? 0 : 1), parentLumType);

            // Each child record, including its shape, is read in full before the parent/single
            // branch, so the stream stays aligned either way.
            for (int c = 1; c <= qtyChildren; c++)
            {
                visualID = BinaryFileReader.ReadLong(br);
                string childCatalog = BinaryFileReader.ReadRLEChars(br);
                string childDesc = BinaryFileReader.ReadRLEChars(br);
                _ = BinaryFileReader.ReadRLEChars(br);
                string childManu = BinaryFileReader.ReadRLEChars(br);
                _ = BinaryFileReader.ReadSingle(br);
                _ = BinaryFileReader.ReadSingle(br);
                bool isVisualSensor = ReadBool(BinaryFileReader.ReadBoolean(br));
                _ = BinaryFileReader.ReadRLEChars(br);
                string childPhotoFile = BinaryFileReader.ReadRLEChars(br);
                string visualProductID = BinaryFileReader.ReadRLEChars(br);
                vslShape childModel = ReadLumShape(br);

                // Child names are numbered from 1, for example "Name (2)" for the second child.
                string childName = name + " (" + c + ")";

                // Go through the layers and add them all to the product...
                List<Entity> modelEnts = new List<Entity>();
                // Shape layers marked invisible are skipped. Every kept entity uses the type's
                // color, not the shape layer's own color, with line weight 1 and a solid style.
                for (int l = 0; l < childModel.layers.Count; l++)
                {
                    if (childModel.layers[l].visible)
                    {
                        for (int pl = 0; pl < childModel.layers[l].polylines.Count; pl++)
                        {
                            Polyline p = new Polyline(0, childModel.layers[l].polylines[pl]);
                            p.Color = layerColor;
                            p.Style = new LineStyle(1, LineStyle.openGLStyles.SOLID);
                            modelEnts.Add(p);
                        }

                        for (int poly = 0; poly < childModel.layers[l].polygons.Count; poly++)
                        {
                            Polyline p = new Polyline(0, childModel.layers[l].polygons[poly]);
                            p.Color = layerColor;
                            p.Style = new LineStyle(1, LineStyle.openGLStyles.SOLID);
                            p.Closed = true;
                            modelEnts.Add(p);
                        }

                        for (int fpoly = 0; fpoly < childModel.layers[l].filledPolygons.Count; fpoly++)
                        {
                            // Filled polygons become closed polylines exactly like ordinary
                            // polygons; no fill is set.
                            Polyline p = new Polyline(0, childModel.layers[l].filledPolygons[fpoly]);
                            p.Color = layerColor;
                            p.Style = new LineStyle(1, LineStyle.openGLStyles.SOLID);
                            p.Closed = true;
                            modelEnts.Add(p);
                        }
                    }

                }

                // Only a parent type gets separate child products, each linked back through
                // ParentProductID to the scheduled parent's ID.
                if (isParentProduct)
                {
                    // Create a product for the child...
                    Product childLumType = new Product(0, Product.ObjectType.Luminaire, childName);
                    childLumType.Catalog = childCatalog;
                    childLumType.ShortDescription = childDesc;
                    childLumType.Manufacturer = childManu;
                    lProp = childLumType.SetLuminaireProperties();
                    lProp.VisualID = visualID;
                    lProp.VisualProductGUID = visualProductID;
                    lProp.HasPole = false;
                    lProp.IsVisualSensor = isVisualSensor;
                    lProp.IsParent = false;
                    lProp.ParentProductID = parentLumType.ID;
                    // The photo is looked up in the scratch folder by the file name from the
                    // stream; a missing file gives null.
                    lProp.PhotoFileBase64 = ReadFileIntoBase64(this.scratchFolderPath + childPhotoFile);
                    childLumType = mProject.ProductSchedule.AddNewScheduleItem(childLumType);
                    childLumType.Model2D = new BlockDefinition(-1, modelEnts.ToArray());

                    // Registered under the child's 1-based number, which is what readLuminaire's
                    // instance loop builds.
                    vslSourceTypeIDtoNewID.Add(GetSourceTypeIdentifierString(stIndex, c), childLumType);
                }
                else
                {
                    lProp = parentLumType.GetProperty<LuminaireProperties>(); // the scheduled copy's, not the original's
                    lProp.PhotoFileBase64 = ReadFileIntoBase64(this.scratchFolderPath + childPhotoFile);
                    lProp.VisualProductGUID = visualProductID;
                    lProp.IsVisualSensor = isVisualSensor;
                    parentLumType.Model2D = new BlockDefinition(-1, modelEnts.ToArray());
                }
            }
        }

        /// <summary>
        /// Returns the whole file as a Base64 string, or null when the file does not exist.
        /// </summary>
        private string ReadFileIntoBase64(string fileName)
        {
            if (File.Exists(fileName))
            {
                return Convert.ToBase64String(File.ReadAllBytes(fileName));
            }

            return null;
        }

        /// <summary>
        /// Builds the lookup key from a type index and a child or instance index, for example (2,
        /// 3) gives "2-3".
        /// </summary>
        private string GetSourceTypeIdentifierString(int stIndex, int i)
        {
            return string.Format("{0}-{1}", stIndex, i);
        }

        /// <summary>
        /// Reads the shape's file name, then a counted list of shape layers.
        /// </summary>
        private vslShape ReadLumShape(BinaryReader br)
        {
            vslShape returnVal;
            returnVal.shapeFileName = BinaryFileReader.ReadRLEChars(br);
            returnVal.layers = new List<vslShapeLayer>();

            int count = BinaryFileReader.ReadLong(br);
            for (int i = 0; i < count; i++)
            {
                returnVal.layers.Add(this.ReadShapeLayer(br));
            }

            return returnVal;
        }

        /// <summary>
        /// Reads a shape layer's header and then three counted lists, in this order: open
        /// polylines, polygons and filled polygons.
        /// </summary>
        private vslShapeLayer ReadShapeLayer(BinaryReader br)
        {
            vslShapeLayer returnVal;
            returnVal.layerName = BinaryFileReader.ReadRLEChars(br);
            returnVal.visible = ReadBool(BinaryFileReader.ReadBoolean(br));
            returnVal.color = ReadColor(BinaryFileReader.ReadLong(br));
            returnVal.polylines = new List<Vector3[]>();
            returnVal.polygons = new List<Vector3[]>();
            returnVal.filledPolygons = new List<Vector3[]>();

            // Each count precedes its own list, so the three loops must run in this order.
            int count = BinaryFileReader.ReadLong(br);
            for (int i = 0; i < count; i++)
            {
                returnVal.polylines.Add(BinaryFileReader.readPolylineVerts(br));
            }

            count = BinaryFileReader.ReadLong(br);
            for (int i = 0; i < count; i++)
            {
                returnVal.polygons.Add(BinaryFileReader.readPolygonVerts(br));
            }

            count = BinaryFileReader.ReadLong(br);
            for (int i = 0; i < count; i++)
            {
                returnVal.filledPolygons.Add(BinaryFileReader.readPolygonVerts(br));
            }

            return returnVal;
        }

        /// <summary>
        /// Codes 0, 1 and 2 map to left, center and right; any other value falls back to left.
        /// </summary>
        private Text.HAlign ConvertVslHJust(int horzJust)
        {
            switch (horzJust)
            {
                case 0:
                    return Text.HAlign.Left;	// vslHJustLeft
                case 1:
                    return Text.HAlign.Center;	// vslHJustCenter
                case 2:
                    return Text.HAlign.Right;	// vslHJustRight
                default:
                    return Text.HAlign.Left;	// vslHJustLeft
            }
        }

        /// <summary>
        /// Code 1 maps to top; 0, 2 and any unknown code all map to bottom, so baseline alignment
        /// is treated as bottom.
        /// </summary>
        private Text.VAlign ConvertVslVJust(int vertJust)
        {
            switch (vertJust)
            {
                case 0:
                    return Text.VAlign.Bottom;    // vslVJustBase
                case 1:
                    return Text.VAlign.Top;			// vslVJustTop
                case 2:
                    return Text.VAlign.Bottom;		// vslVJustBottom
                default:
                    return Text.VAlign.Bottom;    // vslVJustBase
            }
        }

        /// <summary>
        /// The cast does no range check, so a value with no matching enum member passes through as
        /// an undefined enum value.
        /// </summary>
        private LineStyle.openGLStyles readLineStyle(BinaryReader br)
        {
            int lineStyleValue = BinaryFileReader.ReadLong(br);

            // For now, OpenGL and VSL have the same constant values
            return (LineStyle.openGLStyles)lineStyleValue;
        }

        /// <summary>
        /// Interprets the integer as a Win32 COLORREF with red in the low byte, so 255 gives pure
        /// red.
        /// </summary>
        private Drawing.Color ReadColor(int color)
        {
            return Drawing.ColorTranslator.FromWin32(color);
        }

        /// <summary>
        /// Any nonzero value is true, so both 1 and -1 read as true.
        /// </summary>
        private bool ReadBool(int value)
        {
            return Convert.ToBoolean(value);
        }

        /// <summary>
        /// A stored layer ID of 0 is replaced by the root layer's ID; any other value is returned
        /// unchanged and resolved later through the layer map in Read.
        /// </summary>
        private int ReadVisualLayer(BinaryReader br)
        {
            int returnVal = BinaryFileReader.ReadLong(br);
            if (returnVal == 0)
                returnVal = this.mVisualRootLayerID;

            return returnVal;
        }

        /// <summary>
        /// Value type holding a parsed luminaire shape; copies share the same layer list.
        /// </summary>
        private struct vslShape
        {
            public string shapeFileName;
            public List<vslShapeLayer> layers;
        }

        /// <summary>
        /// One shape layer's geometry, with each polyline or polygon kept as a raw vertex array
        /// until readLumType turns it into entities.
        /// </summary>
        private struct vslShapeLayer
        {
            public string layerName;
            public bool visible;
            public Drawing.Color color;
            public List<Vector3[]> polylines;
            public List<Vector3[]> polygons;
            public List<Vector3[]> filledPolygons;
        }
    }
}
