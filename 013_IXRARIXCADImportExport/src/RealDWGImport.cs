/*
 * Imports a CAD drawing by running an external converter that writes a binary geometry file to a
 * scratch folder, then parsing that file and rebuilding its layers and entities through an
 * EntityManager. An import entry point launches the converter and waits for it, then opens the
 * output and calls CreateAutoCADColors, ReadGeometryFile and CreateEntities in that order before
 * deleting the temporary file. ReadGeometryFile reads the header, registers layers through
 * AppendLayers, and then reads each record type into in-memory lists. CreateEntities turns those
 * lists into arcs, polylines and text, each scaled about BasePoint by ScaleFactor. Layer IDs and
 * colours from AppendLayers are kept in dictionaries that the entity readers and colour lookups
 * depend on.
 */
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Color = System.Drawing.Color;

namespace IXRARIX.CADImportExport
{
    /// <summary>
    /// Per-import state lives in instance fields. Each public import entry point resets Filename,
    /// entMgr, ScaleFactor, BasePoint, importedLayers and importEnts before reading. The record
    /// lists and lookup tables below are filled while the geometry file is read and are consumed
    /// afterwards by AppendLayers and the Create methods.
    /// </summary>
    public class RealDWGImport
    {
        /// <summary>
        /// Full path of the geometry file written by the converter; Read and both import overloads
        /// open the file at this path.
        /// </summary>
        private string Filename;
        /// <summary>
        /// Target for every layer and entity built here: AppendLayers registers layers in its
        /// Layers collection, and each Create method builds entities through it.
        /// </summary>
        private EntityManager entMgr;
        /// <summary>
        /// Uniform scale applied to every created entity. The header switch in ReadGeometryFile can
        /// overwrite the value an entry point sets, so a caller's xScaleFactor does not always
        /// survive the read.
        /// </summary>
        private double ScaleFactor;
        /// <summary>
        /// Fixed point for every Scale call. It is the origin, so each coordinate is simply
        /// multiplied by ScaleFactor.
        /// </summary>
        private Vector3 BasePoint;

        /// <summary>
        /// Parent layers, one per layer group, built by AppendLayers with their child layers
        /// attached before all of them are registered with entMgr.
        /// </summary>
        private List<Layer> importedLayers;
        /// <summary>
        /// Entities created during the current import, in creation order; the first overload and
        /// Read return this list.
        /// </summary>
        private List<Entity> importEnts;

        /// <summary>
        /// Colour index to colour table. CreateAutoCADColors fills keys 0 to 255, and it must run
        /// before ReadGeometryFile because AppendLayers already looks colours up through
        /// GetLayerColor.
        /// </summary>
        private Dictionary<int, System.Drawing.Color> AutoCADColor = new Dictionary<int, System.Drawing.Color>();
        /// <summary>
        /// Group names seen so far. Each is keyed by the index of the layer record that first
        /// carried it; only the values are searched when a duplicate group is checked for.
        /// </summary>
        private Dictionary<int, string> LayerGroupNames = new Dictionary<int, string>();
        /// <summary>
        /// Maps a child layer's FullName to the ID that entMgr assigned to it. ReadEntProperties
        /// resolves every entity's layer string through this map.
        /// </summary>
        private Dictionary<string, int> LayerNames = new Dictionary<string, int>();
        /// <summary>
        /// Maps a registered layer ID to its colour; GetEntityColor uses it for entities whose
        /// colour index is 256.
        /// </summary>
        private Dictionary<int, System.Drawing.Color> LayerColors = new Dictionary<int, System.Drawing.Color>();

        /// <summary>
        /// Parsed records waiting for CreateEntities; they are filled in file order by
        /// ReadGeometryFile.
        /// </summary>
        private List<ArcStruct> ArcList = new List<ArcStruct>();
        private List<CircleStruct> CircleList = new List<CircleStruct>();
        private List<DBTextStruct> DBTextList = new List<DBTextStruct>();
        private List<DBTextStruct> DBMTextList = new List<DBTextStruct>();
        private List<FaceStruct> FaceList = new List<FaceStruct>();

        /// <summary>
        /// Holds both face records and polyline records, faces first, so CreatePolylines handles
        /// both with the same code.
        /// </summary>
        private List<Polyline3DStruct> Polyline3DList = new List<Polyline3DStruct>();
        /// <summary>
        /// Every layer record read, after a missing group name has been replaced by the file ID.
        /// </summary>
        private List<LayerStruct> LayerList = new List<LayerStruct>();
        /// <summary>
        /// The first layer record of each distinct group name; AppendLayers builds one parent layer
        /// from each.
        /// </summary>
        private List<LayerStruct> LayerGroupList = new List<LayerStruct>();

        /// <summary>
        /// Host designer used for status messages; while it is null, UpdateStatus does nothing.
        /// </summary>
        protected BaseDesigner.BaseDesigner designer = null;

        /// <summary>
        /// Gate for ReadThickness. Nothing in this class assigns it, so it keeps its default of
        /// false and every line weight comes back as 1.
        /// </summary>
        private bool ReadLineWeights;

        /// <summary>
        /// Runs the converter once on sampleFile and waits for it to finish. The output goes to a
        /// fixed RealDWG.GEOM in scratchDirectory and nothing here reads it back.
        /// </summary>
        public void InitConverter(string sampleFile, string scratchDirectory)
        {
            // The path is built by plain concatenation, so scratchDirectory must end with a path
            // separator. For example, "C:\temp" would produce "C:\tempRealDWG.GEOM".
            string file = scratchDirectory + "RealDWG.GEOM";
            // A leftover file is removed first, so any file present after the run was written by
            // this converter call.
            if (File.Exists(file))
            {
                File.Delete(file);
            }


            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;
            startInfo.FileName = ConverterExe.Location;
            // The converter takes the -import switch, the quoted input and output paths, and the
            // -explode switch. The quotes keep paths that contain spaces as single arguments.
            startInfo.Arguments = "-import \"" + sampleFile + "\" \"" + file + "\" -explode";

            // Any exception from starting or waiting on the process is swallowed, so a missing
            // converter ends the method without an error.
            try
            {
                using (Process exeProcess = Process.Start(startInfo))
                {
                    // Blocks the calling thread until the converter exits, so the output file is
                    // complete once this returns.
                    exeProcess.WaitForExit();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Imports cadFilename into the given entity manager and returns the entities created,
        /// reporting progress through the host designer's UI. The converter's output is written
        /// under the project's temp path and deleted after it has been read.
        /// </summary>
        public List<Entity> RealDWGImportFile(string cadFilename, EntityManager entityManager, BaseDesigner.BaseDesigner hostDesigner)
        {
            // Stored before anything else so that UpdateStatus can report progress. hostDesigner
            // must not be null, because its project temp path is read two lines later.
            designer = hostDesigner;

            UpdateStatus(string.Format("Reading {0}...", Path.GetFileNameWithoutExtension(cadFilename)));

            string scratchDirectory = designer.project.Properties.ProjectTempPath;

            // Random.Next(9999) yields 0 to 9998, so a draw of 42 names the output
            // "RealDWG_42.GEOM". The suffix is never padded.
            Random r = new Random();
            int rInt = r.Next(9999);
            string intString = rInt.ToString();

            string file = scratchDirectory + "RealDWG_" + intString + ".GEOM";

            // A file already at this name is deleted, so only fresh converter output can be read
            // below.
            if (File.Exists(file))
            {
                File.Delete(file);
            }

            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;
            startInfo.FileName = ConverterExe.Location;
            startInfo.Arguments = "-import \"" + cadFilename + "\" \"" + file + "\" -explode";

            // Start and wait failures are swallowed. The File.Exists test further down is what
            // separates success from failure, and on failure an empty list is returned.
            try
            {
                using (Process exeProcess = Process.Start(startInfo))
                {
                    exeProcess.WaitForExit();
                }
            }
            catch
            {
            }

            UpdateStatus(string.Format("Loading {0}...", Path.GetFileNameWithoutExtension(cadFilename)));

            // Per-import state is reset here, after the converter has run. ScaleFactor starts at
            // 1, and the file header may still change it.
            Filename = file;
            entMgr = entityManager;
            ScaleFactor = 1;
            BasePoint = new Vector3(0, 0, 0);
            importedLayers = new List<Layer>();
            importEnts = new List<Entity>();

            // If the converter wrote nothing, no layers or entities are created and the empty
            // importEnts list is returned.
            if (File.Exists(Filename))
            {
                using (BinaryReader bin = new BinaryReader(File.Open(Filename, FileMode.Open)))
                {
                    // The order matters. The colour table must exist before ReadGeometryFile,
                    // whose AppendLayers call looks colours up, and CreateEntities needs the
                    // record lists that the read fills.
                    CreateAutoCADColors();
                    ReadGeometryFile(bin, Filename);
                    CreateEntities();
                }

                // This runs after the using block has disposed the reader and closed the file
                // handle, so the temporary file can be deleted.
                File.Delete(Filename);
            }

            return importEnts;
        }

        /// <summary>
        /// Imports cadFilename into a new, standalone EntityManager and returns it. Nothing goes to
        /// a designer, and the caller supplies the scratch folder and the starting scale.
        /// </summary>
        public EntityManager RealDWGImportFile(string cadFilename, string scratchDirectory, double xScaleFactor)
        {
            // The manager is created with a null argument and is returned even when the import
            // fails part way.
            EntityManager entMgr = new EntityManager(null);

            Random r = new Random();
            int rInt = r.Next(9999);
            string intString = rInt.ToString();

            string file = scratchDirectory + "RealDWG_" + intString + ".GEOM";

            if (File.Exists(file))
            {
                File.Delete(file);
            }

            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;
            startInfo.FileName = ConverterExe.Location;
            startInfo.Arguments = "-import \"" + cadFilename + "\" \"" + file + "\" -explode";

            // Polls the input file up to five times at 100 ms intervals, about half a second in
            // all, and then continues whether or not the lock was released.
            int i = 0;
            FileInfo up = new FileInfo(cadFilename);
            while (Common.FileIO.IsFileLocked(up) && i < 5) // file is locked at this point. Delete of this file will fail
            {
                // Wait on this thread until the cadFilename is ready
                System.Threading.Thread.Sleep(100);
                i++;
            }

            // As in the other overload, converter failures are swallowed and show up only as a
            // missing output file.
            try
            {
                using (Process exeProcess = Process.Start(startInfo))
                {
                    exeProcess.WaitForExit();
                }
            }
            catch
            {
            }

            Filename = file;
            this.entMgr = entMgr;
            // This is only a starting value. ReadGeometryFile replaces it with 1/12 for the unit
            // types handled in its header switch.
            ScaleFactor = xScaleFactor;
            BasePoint = new Vector3(0, 0, 0);
            importedLayers = new List<Layer>();
            importEnts = new List<Entity>();
            // Every step of reading is wrapped, and any exception is swallowed. The caller then
            // gets entMgr holding whatever layers and entities were created before the failure.
            try
            {
                if (File.Exists(Filename))
                {
                    // The output file gets the same bounded wait, up to five 100 ms sleeps, before
                    // it is opened.
                    i = 0;
                    up = new FileInfo(Filename);
                    while (Common.FileIO.IsFileLocked(up) && i < 5) // file is locked at this point. Delete of this file will fail
                    {
                        // Wait on this thread until the geometry file is ready
                        System.Threading.Thread.Sleep(100);
                        i++;
                    }

                    using (BinaryReader bin = new BinaryReader(File.Open(Filename, FileMode.Open)))
                    {
                        CreateAutoCADColors();
                        ReadGeometryFile(bin, Filename);
                        CreateEntities();
                    }

                    // The temporary file is deleted only after a read that did not throw. An
                    // exception inside the using block skips this line.
                    File.Delete(Filename);
                }
            }
            catch
            { 
            }
            return entMgr;
        }

        /// <summary>
        /// Sends a status message to the host designer's UI. It is a no-op while no designer has
        /// been assigned.
        /// </summary>
        public void UpdateStatus(string message)
        {
            if (designer != null)
            {
                designer.UI.RaiseUpdateUIStatus1(message);
            }
        }

        /// <summary>
        /// Parses the file already named by Filename, using whatever entMgr, ScaleFactor and
        /// BasePoint were last set, and returns importEnts. If the file is absent, the list comes
        /// back unchanged.
        /// </summary>
        public List<Entity> Read()
        {
            if (File.Exists(Filename))
            {
                using (BinaryReader bin = new BinaryReader(File.Open(Filename, FileMode.Open)))
                {
                    CreateAutoCADColors();
                    ReadGeometryFile(bin, Filename);
                    CreateEntities();
                }
            }
            return importEnts;
        }

        /// <summary>
        /// Reads the geometry file strictly in sequence. The header holds the file ID, version,
        /// unit type and one ignored long. Then come counted blocks of layers, arcs, circles,
        /// faces, polylines, single-line text and multi-line text. Each count is a long, followed
        /// by that many records. Every field has to be consumed in exactly this order, because
        /// nothing in the stream marks record boundaries.
        /// </summary>
        private void ReadGeometryFile(BinaryReader binReader, string GeomFile)
        {
            // The file ID becomes the group name for any layer that has none, which is why only
            // the last path segment is kept.
            string FileID = BinaryFileReader.ReadRLEChars(binReader);

            //RealPath file names are not complying with RLE
            FileID = System.IO.Path.GetFileName(FileID);

            int FileVersion = BinaryFileReader.ReadLong(binReader);
            int UnitType = BinaryFileReader.ReadLong(binReader);

            // Each branch that assigns sets ScaleFactor to 1/12, so a radius of 24 in the file
            // becomes 2 after Scale. Version 4 with a unit type other than 0 or 1, and other
            // versions with a unit type other than 1, leave the value set by the entry point.
            switch (FileVersion)
            {
                case 4:
                    if (UnitType == 0)
                    {
                        ScaleFactor = 0.083333333333333329;
                    }
                    else if (UnitType == 1)
                    {
                        ScaleFactor = 0.083333333333333329;
                    }
                    break;

                default:
                    // This has become deprecated due to v4 geom being the only format we support.
                    if (UnitType == 1)
                    {
                        ScaleFactor = 0.083333333333333329;
                    }
                    break;
            }

            // This header field is read only to advance the stream; its value is not used.
            int PlineHasWidth = BinaryFileReader.ReadLong(binReader);

            LayerStruct xLayer = new LayerStruct();

            // A layer count of zero skips this loop, and AppendLayers then registers nothing.
            int LayerListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < LayerListCount; i++)
            {
                xLayer = ReadLayer(binReader);
                // A layer record without a group name is placed in a group named after the file
                // ID.
                if (xLayer.LayerGroupName == null)
                {
                    xLayer.LayerGroupName = FileID;
                }
                LayerList.Add(xLayer);

                // Searches the names collected so far for this layer's group name. Example: layers
                // A and B in group G, then C in group H, give LayerGroupList = [A, C] and
                // LayerGroupNames = {0: G, 2: H}.
                bool Found = false;
                foreach (KeyValuePair<int, string> kp in LayerGroupNames)
                {
                    if (kp.Value == xLayer.LayerGroupName)
                    {
                        Found = true;
                    }
                }

                if (Found == false)
                {
                    // The first layer record of a group becomes its representative, and
                    // AppendLayers takes the parent layer's colour and state from it.
                    LayerGroupList.Add(xLayer);
                    LayerGroupNames.Add(i, xLayer.LayerGroupName);
                }
            }

            // Layers are registered before any entity record is read. ReadEntProperties looks each
            // entity's layer name up in LayerNames, which AppendLayers fills.
            AppendLayers();

            //Read Arcs into Memory
            ArcStruct xArc = new ArcStruct();

            // Arc records; their angles are later passed through RadianToDegree in CreateArcs.
            int ArcListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < ArcListCount; i++)
            {
                xArc = ReadArc(binReader);
                ArcList.Add(xArc);
            }

            //Read Circles into Memory
            CircleStruct xCircle = new CircleStruct();

            // Circle records, read in the same way as arcs but without angles.
            int CircleListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < CircleListCount; i++)
            {
                xCircle = ReadCircle(binReader);
                CircleList.Add(xCircle);
            }

            //Read Face into Memory
            Polyline3DStruct xFace = new Polyline3DStruct();

            // Face records are converted to closed polylines by ReadFace and stored in the shared
            // polyline list ahead of the real polylines.
            int FaceListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < FaceListCount; i++)
            {
                xFace = ReadFace(binReader);
                Polyline3DList.Add(xFace);
            }

            //Read LightWeightPolyline Polyline into Memory
            Polyline3DStruct xPLine3D = new Polyline3DStruct();

            // Polyline records go into the same list as faces; their own Closed flag decides later
            // between a polygon and an open line.
            int PolylineListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < PolylineListCount; i++)
            {
                xPLine3D = ReadPolyline(binReader);
                Polyline3DList.Add(xPLine3D);
            }

            //Read DBText into Memory
            DBTextStruct xDBText = new DBTextStruct();

            // Single-line text records are read without the trailing width field.
            int DBTextListCount = BinaryFileReader.ReadLong(binReader);
            for (int i = 0; i < DBTextListCount; i++)
            {
                xDBText = ReadDBText(binReader);
                DBTextList.Add(xDBText);
            }

            //Read MText into Memory
            int MTextListCount = BinaryFileReader.ReadLong(binReader);
            // Multi-line text uses the single-line layout plus one trailing width double, and is
            // kept in its own list so that CreateText can treat it differently.
            for (int i = 0; i < MTextListCount; i++)
            {
                DBMTextList.Add(ReadDBText(binReader, true));
            }
        }

        /// <summary>
        /// Reads four longs in a fixed order. The Create methods use only TrueColor, as a table
        /// index, and AppendLayers also checks IsByColor on layer records.
        /// </summary>
        private EntColorProperties ReadEntColorProperties(BinaryReader br)
        {
            EntColorProperties xEntColorProp = new EntColorProperties();

            xEntColorProp.IsByBlock = BinaryFileReader.ReadLong(br);
            xEntColorProp.IsByColor = BinaryFileReader.ReadLong(br);
            xEntColorProp.IsByLayer = BinaryFileReader.ReadLong(br);
            xEntColorProp.TrueColor = BinaryFileReader.ReadLong(br);

            return xEntColorProp;
        }

        /// <summary>
        /// Reads the common entity header: block name, layer name, an ignored long, line type, line
        /// weight and visibility. It then resolves the layer name to an entMgr layer ID.
        /// </summary>
        private EntProperties ReadEntProperties(BinaryReader br)
        {
            EntProperties returnVal = new EntProperties();

            returnVal.BlockName = BinaryFileReader.ReadRLEChars(br);
            returnVal.Layer = BinaryFileReader.ReadRLEChars(br);
            // This long is consumed only to keep the stream aligned; its value is discarded.
            BinaryFileReader.ReadLong(br);
            returnVal.Linetype = BinaryFileReader.ReadRLEChars(br);
            // The weight arrives as a long and is widened to double for ReadThickness.
            returnVal.LineWeight = this.ReadThickness(BinaryFileReader.ReadLong(br));
            returnVal.Visible = BinaryFileReader.ReadLong(br);

            // The dictionary indexer throws KeyNotFoundException if the layer string is not a
            // FullName that AppendLayers registered. Inside the second overload's try block, that
            // ends the import with a partly filled manager.
            returnVal.LayerID = this.LayerNames[returnVal.Layer];

            return returnVal;
        }

        /// <summary>
        /// Arc record layout after the shared headers: centre, end angle, normal, radius, start
        /// angle and thickness, in that order. The end angle comes before the start angle in the
        /// stream.
        /// </summary>
        private ArcStruct ReadArc(BinaryReader br)
        {
            ArcStruct returnVal = new ArcStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);
            returnVal.Center = BinaryFileReader.Read3DFromDouble(br);
            returnVal.EndAngle = BinaryFileReader.ReadDouble(br);
            returnVal.Normal = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Radius = BinaryFileReader.ReadDouble(br);
            returnVal.StartAngle = BinaryFileReader.ReadDouble(br);
            returnVal.Thickness = BinaryFileReader.ReadDouble(br);

            return returnVal;
        }

        /// <summary>
        /// Circle record layout after the shared headers: centre, normal, radius and thickness.
        /// </summary>
        private CircleStruct ReadCircle(BinaryReader br)
        {

            CircleStruct returnVal = new CircleStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);
            returnVal.Center = BinaryFileReader.Read3DFromDouble(br);

            returnVal.Normal = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Radius = BinaryFileReader.ReadDouble(br);

            returnVal.Thickness = BinaryFileReader.ReadDouble(br);

            return returnVal;
        }

        /// <summary>
        /// Text record layout after the shared headers: alignment point, height, four mode and
        /// mirror longs, justify code, normal, oblique angle, position, rotation, text, vertical
        /// mode and width factor. A trailing width follows only for multi-line text.
        /// </summary>
        private DBTextStruct ReadDBText(BinaryReader br, bool isMText = false)
        {
            DBTextStruct returnVal = new DBTextStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);
            returnVal.AlignmentPoint = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Height = BinaryFileReader.ReadDouble(br);
            returnVal.HorizontalMode = BinaryFileReader.ReadLong(br);
            returnVal.IsDefaultAlignment = BinaryFileReader.ReadLong(br);
            returnVal.IsMirrorX = BinaryFileReader.ReadLong(br);
            returnVal.IsMirrorY = BinaryFileReader.ReadLong(br);
            returnVal.Justify = BinaryFileReader.ReadLong(br);
            returnVal.Normal = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Oblique = BinaryFileReader.ReadDouble(br);
            returnVal.Position = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Rotation = BinaryFileReader.ReadDouble(br);
            returnVal.TextString = BinaryFileReader.ReadRLEChars(br);
            returnVal.VerticalMode = BinaryFileReader.ReadLong(br);
            returnVal.WidthFactor = BinaryFileReader.ReadDouble(br);
            // Width is read only when the caller asks for the multi-line layout. Reading it for
            // single-line records would shift every following field.
            if (isMText)
            {
                returnVal.Width = BinaryFileReader.ReadDouble(br);
            }
            else
            {
                // A zero width for single-line text makes CreateText's Width > 0 test false, so no
                // width is applied to it.
                returnVal.Width = 0;
            }
            return returnVal;
        }

        /// <summary>
        /// Alternative multi-line text layout with its own fields, ending in text, text height and
        /// width. ReadGeometryFile reads multi-line text through ReadDBText instead.
        /// </summary>
        private MTextStruct ReadMText(BinaryReader br)
        {
            MTextStruct returnVal = new MTextStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);
            returnVal.ActualHeight = BinaryFileReader.ReadDouble(br);
            returnVal.ActualWidth = BinaryFileReader.ReadDouble(br);
            returnVal.Attachment = BinaryFileReader.ReadLong(br);
            returnVal.Direction = BinaryFileReader.Read3DFromDouble(br);
            returnVal.FlowDirection = BinaryFileReader.ReadLong(br);
            returnVal.LineSpacingFactor = BinaryFileReader.ReadDouble(br);
            returnVal.LineSpacingStyle = BinaryFileReader.ReadLong(br);
            returnVal.Location = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Normal = BinaryFileReader.Read3DFromDouble(br);
            returnVal.Rotation = BinaryFileReader.ReadDouble(br);
            returnVal.Text = BinaryFileReader.ReadRLEChars(br);
            returnVal.TextHeight = BinaryFileReader.ReadDouble(br);
            returnVal.Width = BinaryFileReader.ReadDouble(br);

            return returnVal;
        }

        /// <summary>
        /// Reads a face as a vertex list and returns it as a closed polyline without normal or
        /// thickness, so CreatePolylines can build it like any other closed shape.
        /// </summary>
        private Polyline3DStruct ReadFace(BinaryReader br)
        {

            Polyline3DStruct returnVal = new Polyline3DStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);

            // The array is sized from the file's count. A count of zero gives an empty face, and a
            // negative count throws when the array is allocated.
            returnVal.NumberVertices = BinaryFileReader.ReadLong(br);

            returnVal.Vertex = new Vector3[returnVal.NumberVertices];

            for (int i = 0; i < returnVal.NumberVertices; i++)
            {
                returnVal.Vertex[i] = BinaryFileReader.Read3DFromDouble(br);
                // Each vertex is followed by a flag long that is read only to keep the stream
                // aligned.
                int faceflags = BinaryFileReader.ReadLong(br);
            }
            // Any non-zero Closed value sends the shape down CreatePolylines' polygon path, so
            // faces always become closed polygons.
            returnVal.Closed = -1;
            returnVal.PolyType = 0;
            returnVal.Thickness = 0;

            return returnVal;
        }

        /// <summary>
        /// Layer record layout: name, ID, colour block, editable flag and visible flag. The ID from
        /// the file is not used for registration; AppendLayers gets new IDs from entMgr.
        /// </summary>
        private LayerStruct ReadLayer(BinaryReader br)
        {
            LayerStruct returnVal = new LayerStruct();

            returnVal.LayerName = BinaryFileReader.ReadRLEChars(br);
            returnVal.LayerID = BinaryFileReader.ReadLong(br);
            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.IsEditable = BinaryFileReader.ReadLong(br);
            returnVal.IsVisible = BinaryFileReader.ReadLong(br);

            return returnVal;
        }

        /// <summary>
        /// Polyline record layout after the shared headers: closed flag, normal, type, thickness,
        /// vertex count, then that many vertices with no per-vertex flag, unlike faces.
        /// </summary>
        private Polyline3DStruct ReadPolyline(BinaryReader br)
        {
            Polyline3DStruct returnVal = new Polyline3DStruct();

            returnVal.EntColor = ReadEntColorProperties(br);
            returnVal.EntProperties = ReadEntProperties(br);

            returnVal.Closed = BinaryFileReader.ReadLong(br);
            returnVal.Normal = BinaryFileReader.Read3DFromDouble(br);
            returnVal.PolyType = BinaryFileReader.ReadLong(br);
            returnVal.Thickness = BinaryFileReader.ReadDouble(br);

            returnVal.NumberVertices = BinaryFileReader.ReadLong(br);
            returnVal.Vertex = new Vector3[returnVal.NumberVertices];

            for (int i = 0; i < returnVal.NumberVertices; i++)
            {
                returnVal.Vertex[i] = BinaryFileReader.Read3DFromDouble(br);
            }

            return returnVal;
        }

        /// <summary>
        /// Converts a stored weight to a positive integer line width. With ReadLineWeights set, 211
        /// gives round(10.0) = 10 and 30 gives round(1.42) = 1, while 10 rounds to 0 and is raised
        /// to 1. A zero, negative or gated-off weight returns 1.
        /// </summary>
        private int ReadThickness(double val)
        {
            if (this.ReadLineWeights && val > 0)
            {
                int i = (int)Math.Round((val / 211) * 10, MidpointRounding.AwayFromZero);
                if (i <= 0)
                {
                    return 1;
                }
                else
                {
                    return i;
                }
            }
            return 1;
        }

        /// <summary>
        /// Builds entities in a fixed order, so importEnts lists arcs, then circles, then faces and
        /// polylines, then single-line text and then multi-line text.
        /// </summary>
        public void CreateEntities()
        {
            CreateArcs();
            CreateCircles();
            CreatePolylines();
            CreateText(this.DBTextList);
            CreateText(this.DBMTextList, true);
        }

        /// <summary>
        /// Creates an arc through entMgr for each arc record whose normal points exactly along +Z,
        /// then scales it and adds it to importEnts.
        /// </summary>
        private void CreateArcs()
        {
            System.Drawing.Color NewColor = Color.Black;
            Vector3 Center = new Vector3();
            foreach (ArcStruct Arc in ArcList)
            {
                ArcStruct xArc = Arc;

                // The third argument is true, so the colour comes from the table, or from the
                // layer colour for index 256.
                NewColor = GetEntityColor(xArc.EntColor.TrueColor, xArc.EntProperties.LayerID, true);

                Center = new Vector3(xArc.Center.X, xArc.Center.Y, xArc.Center.Z);
                double StartAngle = VisualMath.RadianToDegree(xArc.StartAngle);
                double EndAngle = VisualMath.RadianToDegree(xArc.EndAngle);

                // Only an exact Z of 1 passes. Arcs with a flipped normal, a tilted normal or one
                // slightly off 1 are left out without any message.
                if (xArc.Normal.Z == 1)
                {
                    IXRARIX.BaseDesigner.Drawing.Arc AcadArc;

                    AcadArc = entMgr.CreateArc(
                    Center,
                    xArc.Radius,
                    StartAngle,
                    EndAngle,
                    NewColor,
                    new LineStyle(xArc.EntProperties.LineWeight),
                    xArc.EntProperties.LayerID);

                    // Entities are created in file units and scaled afterwards. With ScaleFactor
                    // 1/12, a centre at (12, 24, 0) with radius 6 ends at (1, 2, 0) with radius
                    // 0.5.
                    AcadArc.Scale(this.BasePoint, this.ScaleFactor, this.ScaleFactor);
                    this.importEnts.Add(AcadArc);
                }
            }
        }

        /// <summary>
        /// Each circle becomes a full arc, and there is no normal test here, unlike CreateArcs.
        /// </summary>
        private void CreateCircles()
        {
            System.Drawing.Color NewColor = Color.Black;
            Vector3 Center = new Vector3();

            foreach (CircleStruct Circle in CircleList)
            {
                CircleStruct xCircle = Circle;
                NewColor = GetEntityColor(xCircle.EntColor.TrueColor, xCircle.EntProperties.LayerID, true);

                Center = new Vector3(xCircle.Center.X, xCircle.Center.Y, xCircle.Center.Z);

                // A sweep from 0 to 360 degrees closes the arc, and the entity's layer ID comes
                // from the record's resolved properties.
                IXRARIX.BaseDesigner.Drawing.Arc AcadArc = entMgr.CreateArc(Center, xCircle.Radius, 0, 360, NewColor, new LineStyle(xCircle.EntProperties.LineWeight), xCircle.EntProperties.LayerID);

                AcadArc.Scale(this.BasePoint, this.ScaleFactor, this.ScaleFactor);
                this.importEnts.Add(AcadArc);
            }
        }

        /// <summary>
        /// Builds closed polygons or open lines from both face and polyline records, skipping
        /// two-point shapes whose points coincide.
        /// </summary>
        private void CreatePolylines()
        {
            System.Drawing.Color NewColor = Color.Black;
            foreach (Polyline3DStruct Polyline in Polyline3DList)
            {
                Polyline3DStruct xPolyline = Polyline;
                bool identicalNodes = false;
                NewColor = GetEntityColor(xPolyline.EntColor.TrueColor, xPolyline.EntProperties.LayerID, true);

                // The vertices are copied into a fresh array, so the entity does not share the
                // record's array.
                Vector3[] nodes = new Vector3[xPolyline.NumberVertices];
                for (var j = 0; j <= xPolyline.NumberVertices - 1; j++)
                {
                    Vector3 v = xPolyline.Vertex[j];
                    nodes[j] = v;
                }
                // The coincidence check covers only exactly two vertices. Longer shapes whose
                // points all coincide are still created.
                if (xPolyline.NumberVertices == 2)
                {
                    identicalNodes = Vector3.IsEqualVector(xPolyline.Vertex[0], xPolyline.Vertex[1]);
                }
                if (!identicalNodes)
                {
                    // Faces always take this branch because ReadFace sets Closed to -1.
                    if (xPolyline.Closed != 0)
                    {
                        IXRARIX.BaseDesigner.Drawing.Polyline AcadPolygon = entMgr.CreatePolygon(nodes, NewColor, new LineStyle(xPolyline.EntProperties.LineWeight), xPolyline.EntProperties.LayerID);
                        AcadPolygon.Scale(this.BasePoint, this.ScaleFactor, this.ScaleFactor);
                        this.importEnts.Add(AcadPolygon);
                        // The flag is set after the polygon has been scaled and added; the same
                        // object is already in importEnts.
                        AcadPolygon.Closed = true;
                    }
                    else
                    {
                        IXRARIX.BaseDesigner.Drawing.Polyline AcadPolyline = entMgr.CreateLine(nodes, NewColor, new LineStyle(xPolyline.EntProperties.LineWeight), xPolyline.EntProperties.LayerID);
                        AcadPolyline.Scale(this.BasePoint, this.ScaleFactor, this.ScaleFactor);
                        this.importEnts.Add(AcadPolyline);
                    }
                }
            }
        }

        /// <summary>
        /// Creates text entities in the background bucket, choosing alignment by record type. The
        /// per-height position tweak is applied only to single-line text.
        /// </summary>
        private void CreateText(List<DBTextStruct> cadEnts, bool isMtext = false)
        {
            System.Drawing.Color NewColor = Color.Black;
            foreach (DBTextStruct DBText in cadEnts)
            {
                DBTextStruct xDBText = DBText;

                NewColor = GetEntityColor(xDBText.EntColor.TrueColor, xDBText.EntProperties.LayerID, true);

                string text = xDBText.TextString;
                // Removes a leading three-character control prefix, so "%%UTitle" is drawn as
                // "Title". The prefix is removed only at the start of the string.
                if (text.StartsWith("%%U"))
                {
                    text = text.Substring(3, text.Length - 3);
                }

                float height = (float)xDBText.Height;
                // Records with zero or negative height are skipped completely.
                if (height > 0f)
                {
                    BaseDesigner.Drawing.Text.HAlign alignH = BaseDesigner.Drawing.Text.HAlign.Left;
                    BaseDesigner.Drawing.Text.VAlign alignV = BaseDesigner.Drawing.Text.VAlign.Top;

                    Vector3 location = new Vector3();
                    // Multi-line text keeps its position unchanged. Single-line text may switch to
                    // its alignment point and is then shifted by a fraction of its height.
                    if (isMtext)
                    {
                        GetMTextAlignment(xDBText, out alignH, out alignV, out location);
                    }
                    else
                    {
                        GetDTextAlignment(xDBText, out alignH, out alignV, out location);
                        TextAlignmentTweak(xDBText, ref location, alignH, alignV);
                    }

                    // The blank test runs on the stored string, not on the stripped one, so only
                    // text that was blank to begin with is skipped.
                    if (!string.IsNullOrWhiteSpace(xDBText.TextString))
                    {
                        var txt = entMgr.CreateText(location,
                            text,
                            NewColor,
                            height,
                            alignH,
                            alignV,
                            xDBText.EntProperties.LayerID, EntityManager.Bucket.Background);

                        // Width is applied only to multi-line records with a positive width;
                        // single-line records carry 0.
                        if (isMtext && xDBText.Width > 0)
                        {
                            txt.Width = xDBText.Width;
                        }

                        // Rotation is stored in radians and set as degrees. A zero rotation leaves
                        // the entity's default orientation.
                        if (xDBText.Rotation != 0)
                        {
                            txt.Orientation = VisualMath.RadianToDegree(xDBText.Rotation);
                        }

                        // Position and size are scaled about the origin like every other entity.
                        txt.Scale(this.BasePoint, this.ScaleFactor, this.ScaleFactor);
                        this.importEnts.Add(txt);
                    }
                }
            }
        }

        /// <summary>
        /// Shifts a single-line text anchor by fractions of its height along the rotated axes.
        /// Example: height 2, rotation 0, bottom-left alignment gives Y -= 1 and X -= 0.5; with
        /// justify code 6, 13 or 7 added, Y then rises by 0.5.
        /// </summary>
        private void TextAlignmentTweak(DBTextStruct dtext, ref Vector3 location, BaseDesigner.Drawing.Text.HAlign h, BaseDesigner.Drawing.Text.VAlign v)
        {
            // A bottom alignment moves the anchor half a height down along the text's local Y
            // axis; with rotation 90 degrees that becomes a move in +X.
            if (v == BaseDesigner.Drawing.Text.VAlign.Bottom)
            {
                location.Y -= Math.Cos(dtext.Rotation) * dtext.Height / 2;
                location.X += Math.Sin(dtext.Rotation) * dtext.Height / 2;
            }

            if (dtext.Justify == 6 || dtext.Justify == 13 || dtext.Justify == 7) // Middle or Bottom Left
            {
                location.Y += Math.Cos(dtext.Rotation) * dtext.Height / 4;
                location.X -= Math.Sin(dtext.Rotation) * dtext.Height / 4;
            }

            // A left alignment moves the anchor a quarter height back along the text's baseline
            // direction.
            if (h == BaseDesigner.Drawing.Text.HAlign.Left)
            {
                location.X -= Math.Cos(dtext.Rotation) * dtext.Height/4;
                location.Y -= Math.Sin(dtext.Rotation) * dtext.Height/4;
                
            }

            // A right alignment moves the anchor a quarter height forward along the baseline;
            // centre alignment is not moved horizontally.
            if (h == BaseDesigner.Drawing.Text.HAlign.Right)
            {
                location.X += Math.Cos(dtext.Rotation) *  dtext.Height/4;
                location.Y += Math.Sin(dtext.Rotation) *  dtext.Height/4;
            }
        }

        /// <summary>
        /// Maps a multi-line justify code to horizontal and vertical alignment. The location is
        /// always the record's position, and any code outside 1 to 9 falls back to top-left.
        /// </summary>
        private void GetMTextAlignment(DBTextStruct dtext, out BaseDesigner.Drawing.Text.HAlign h, out BaseDesigner.Drawing.Text.VAlign v, out Vector3 location)
        {
            location = dtext.Position;
            switch (dtext.Justify)
            {
                case 1: // TL
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    break;
                case 2: // TC
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    break;
                case 3: // TR
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    break;
                case 4: // L
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    break;
                case 5: // C
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    break;
                case 6: // R
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    break;
                case 7: // BL
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                case 8: // BC
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                case 9: // BR
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                default:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    break;
            }
        }

        /// <summary>
        /// Maps a single-line justify code to an alignment pair and picks the anchor. Codes 1, 2,
        /// 4, 6, 7, 9, 10 and 13 use the alignment point. The others, including unlisted codes such
        /// as 3, keep the position, and unlisted codes default to left-bottom.
        /// </summary>
        private void GetDTextAlignment(DBTextStruct dtext, out BaseDesigner.Drawing.Text.HAlign h, out BaseDesigner.Drawing.Text.VAlign v, out Vector3 location)
        {
            location = dtext.Position;
            switch (dtext.Justify)
            {
                case 0:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                case 1:
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    location = dtext.AlignmentPoint;                    
                    break;
                case 2:
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    location = dtext.AlignmentPoint;
                    break;
                case 4: // Center Middle
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    location = dtext.AlignmentPoint;
                    break;
                case 5:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                case 6:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    location = dtext.AlignmentPoint;
                    break;
                case 7:
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    location = dtext.AlignmentPoint;
                    break;
                case 8:
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Top;
                    break;
                case 9:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    location = dtext.AlignmentPoint;
                    break;
                case 10:
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    location = dtext.AlignmentPoint;
                    break;
                case 11:
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Center;
                    break;
                case 12:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                case 13:
                    h = BaseDesigner.Drawing.Text.HAlign.Center;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    location = dtext.AlignmentPoint;
                    break;
                case 14:
                    h = BaseDesigner.Drawing.Text.HAlign.Right;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
                default:
                    h = BaseDesigner.Drawing.Text.HAlign.Left;
                    v = BaseDesigner.Drawing.Text.VAlign.Bottom;
                    break;
            }
        }

        /// <summary>
        /// Turns each layer group into a parent layer with its member layers as children and
        /// registers all of them with entMgr. Every registered child's full name and ID are
        /// recorded so that entity records can find their layer and colour.
        /// </summary>
        private void AppendLayers()
        {
            //Layers are being treated as group layers in MBS
            //MasterGroupLayer will be saved as a file layer

            int LayerCounter = 0;
            for (int i = 0; i < LayerGroupList.Count; i++)
            {
                LayerCounter = LayerCounter++;
                // The parent takes its colour and state from the group's first layer record.
                System.Drawing.Color TempColor = GetLayerColor(LayerGroupList[i].EntColor.TrueColor, true);
                Layer.ColorModes cm = Layer.ColorModes.ByEntity;
                Layer.Modes m = LayerState(LayerGroupList[i]);
                // Groups and child layers all keep their entities' own colours (ByEntity); the
                // designer has no random or solid layer colour mode.
                if (LayerGroupList[i].EntColor.IsByColor == 0)
                {
                    cm = Layer.ColorModes.ByEntity;
                }
                Layer ParentLayer = new Layer(LayerCounter, LayerGroupList[i].LayerGroupName, TempColor, cm, m, false);
                this.importedLayers.Add(ParentLayer);
                // Every layer with the same group name becomes a child, including the record that
                // introduced the group, so that record appears both as the parent's source and as
                // a child.
                for (int j = 0; j < LayerList.Count; j++)
                {
                    if (LayerGroupList[i].LayerGroupName == LayerList[j].LayerGroupName)
                    {
                        TempColor = GetLayerColor(LayerList[j].EntColor.TrueColor, true);
                        cm = Layer.ColorModes.ByEntity;
                        m = LayerState(LayerList[j]);
                        Layer ChildLayer = new Layer(LayerCounter, LayerList[j].LayerName, TempColor, cm, m, false);
                        ChildLayer.FullName = LayerList[j].FullLayerName;
                        ParentLayer.AddChild(ChildLayer);
                    }
                }
                // After the children are attached, the parent's mode is set to ByLayer, replacing
                // the state LayerState gave it.
                ParentLayer.Mode = Layer.Modes.ByLayer;
            }

            // Each parent is registered before its children, and each child is added under the
            // returned parent layer.
            foreach (Layer l in this.importedLayers)
            {
                Layer importedLayer = entMgr.Layers.AddLayer(l.Name, l.Color, l.ColorMode, l.Mode);
                if (l.HasChildren)
                {
                    Layer newChild;
                    foreach (Layer Child in l.GetChildren)
                    {
                        newChild = entMgr.Layers.AddLayer(Child.Name, Child.Color, Child.ColorMode, Child.Mode, importedLayer);

                        // fix for color not carrying over in some circumstances
                        LayerNames[Child.FullName] = newChild.ID;
                        LayerColors[newChild.ID] = Child.Color;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the table colour for an index, except index 7. There the value compared is white
        /// either way, from Color.White or from the table, so it never equals Color.Black and the
        /// result is Black.
        /// </summary>
        private System.Drawing.Color GetLayerColor(int acadColorIndex, bool ignoreSpecialWhite)
        {
            System.Drawing.Color NewColor = Color.White;
            if (ignoreSpecialWhite)
            {
                // The table lookup throws KeyNotFoundException for an index outside 0 to 255.
                NewColor = this.AutoCADColor[acadColorIndex];
            }

            if (acadColorIndex == 7)
            {
                if (NewColor == Color.Black)
                {
                    NewColor = Color.White;
                }
                else
                {
                    NewColor = Color.Black;
                }
            }
            else
            {
                NewColor = this.AutoCADColor[acadColorIndex];
            }
            return NewColor;
        }

        /// <summary>
        /// Like GetLayerColor, but index 256 returns the registered colour of the entity's layer.
        /// For example, an entity on a child layer that entMgr gave ID 5 gets LayerColors[5]. That
        /// lookup throws if layerID was never recorded by AppendLayers.
        /// </summary>
        private System.Drawing.Color GetEntityColor(int acadColorIndex, int layerID, bool ignoreSpecialWhite)
        {
            System.Drawing.Color NewColor = Color.White;
            if (acadColorIndex == 256)
            {
                //BYLAYER and BYBLOCK both don't appear to serialize correctly into AutoCAD

                NewColor = this.LayerColors[layerID];
                return NewColor;
            }
            else if (ignoreSpecialWhite)
            {
                NewColor = this.AutoCADColor[acadColorIndex];
            }

            // As in GetLayerColor, index 7 always resolves to Black, and the other indexes resolve
            // to their table entry.
            if (acadColorIndex == 7)
            {
                if (NewColor == Color.Black)
                {
                    NewColor = Color.White;
                }
                else
                {
                    NewColor = Color.Black;
                }
            }
            else
            {
                NewColor = this.AutoCADColor[acadColorIndex];
            }

            return NewColor;
        }

        /// <summary>
        /// Visibility is checked first, so a layer that is both hidden and not editable comes out
        /// Hidden rather than Locked.
        /// </summary>
        private Layer.Modes LayerState(LayerStruct xLayer)
        {
            if (xLayer.IsVisible == 0)
            {
                return BaseDesigner.Drawing.Layer.Modes.Hidden;
            }
            else if (xLayer.IsEditable == 0)
            {
                return BaseDesigner.Drawing.Layer.Modes.Locked;
            }
            else
            {
                return BaseDesigner.Drawing.Layer.Modes.Editable;
            }
        }

        private int LayerColor(LayerStruct xLayer)
        {
            return 1;
        }

        /// <summary>
        /// Stands in for System.Drawing's ColorTranslator in this class: the table's codes have their
        /// leading zeros dropped ("#FF" is 0000FF), so each is padded to six digits before it is read.
        /// </summary>
        private static class ColorTranslator
        {
            public static Color FromHtml(string code)
            {
                // TrimStart removes every leading '#'. PadLeft leaves codes that are already six
                // digits long unchanged and passes longer codes through as they are.
                return System.Drawing.ColorTranslator.FromHtml("#" + code.TrimStart('#').PadLeft(6, '0'));
            }
        }

        /// <summary>
        /// Fills the colour table with one entry for each index from 0 to 255 through the nested
        /// ColorTranslator, which hides System.Drawing's class of the same name inside this class.
        /// Add is used, so the table must have no entries for these keys when this runs.
        /// </summary>
        private void CreateAutoCADColors()
        {
            AutoCADColor.Add(0, ColorTranslator.FromHtml("#0"));
            AutoCADColor.Add(1, ColorTranslator.FromHtml("#FF0000"));
            AutoCADColor.Add(2, ColorTranslator.FromHtml("#FFFF00"));
            AutoCADColor.Add(3, ColorTranslator.FromHtml("#00FF00"));
            AutoCADColor.Add(4, ColorTranslator.FromHtml("#00FFFF"));
            AutoCADColor.Add(5, ColorTranslator.FromHtml("#0000FF"));
            AutoCADColor.Add(6, ColorTranslator.FromHtml("#FF00FF"));
            AutoCADColor.Add(7, ColorTranslator.FromHtml("#FFFFFF"));
            AutoCADColor.Add(8, ColorTranslator.FromHtml("#808080"));
            AutoCADColor.Add(9, ColorTranslator.FromHtml("#C0C0C0"));
            AutoCADColor.Add(10, ColorTranslator.FromHtml("#FF"));
            AutoCADColor.Add(11, ColorTranslator.FromHtml("#7F7FFF"));
            AutoCADColor.Add(12, ColorTranslator.FromHtml("#A5"));
            AutoCADColor.Add(13, ColorTranslator.FromHtml("#5252A5"));
            AutoCADColor.Add(14, ColorTranslator.FromHtml("#7F"));
            AutoCADColor.Add(15, ColorTranslator.FromHtml("#3F3F7F"));
            AutoCADColor.Add(16, ColorTranslator.FromHtml("#4C"));
            AutoCADColor.Add(17, ColorTranslator.FromHtml("#26264C"));
            AutoCADColor.Add(18, ColorTranslator.FromHtml("#26"));
            AutoCADColor.Add(19, ColorTranslator.FromHtml("#131326"));
            AutoCADColor.Add(20, ColorTranslator.FromHtml("#3FFF"));
            AutoCADColor.Add(21, ColorTranslator.FromHtml("#7F9FFF"));
            AutoCADColor.Add(22, ColorTranslator.FromHtml("#29A5"));
            AutoCADColor.Add(23, ColorTranslator.FromHtml("#5267A5"));
            AutoCADColor.Add(24, ColorTranslator.FromHtml("#1F7F"));
            AutoCADColor.Add(25, ColorTranslator.FromHtml("#3F4F7F"));
            AutoCADColor.Add(26, ColorTranslator.FromHtml("#134C"));
            AutoCADColor.Add(27, ColorTranslator.FromHtml("#262F4C"));
            AutoCADColor.Add(28, ColorTranslator.FromHtml("#926"));
            AutoCADColor.Add(29, ColorTranslator.FromHtml("#131726"));
            AutoCADColor.Add(30, ColorTranslator.FromHtml("#7FFF"));
            AutoCADColor.Add(31, ColorTranslator.FromHtml("#7FBFFF"));
            AutoCADColor.Add(32, ColorTranslator.FromHtml("#52A5"));
            AutoCADColor.Add(33, ColorTranslator.FromHtml("#527CA5"));
            AutoCADColor.Add(34, ColorTranslator.FromHtml("#3F7F"));
            AutoCADColor.Add(35, ColorTranslator.FromHtml("#3F5F7F"));
            AutoCADColor.Add(36, ColorTranslator.FromHtml("#264C"));
            AutoCADColor.Add(37, ColorTranslator.FromHtml("#26394C"));
            AutoCADColor.Add(38, ColorTranslator.FromHtml("#1326"));
            AutoCADColor.Add(39, ColorTranslator.FromHtml("#131C26"));
            AutoCADColor.Add(40, ColorTranslator.FromHtml("#BFFF"));
            AutoCADColor.Add(41, ColorTranslator.FromHtml("#7FDFFF"));
            AutoCADColor.Add(42, ColorTranslator.FromHtml("#7CA5"));
            AutoCADColor.Add(43, ColorTranslator.FromHtml("#5291A5"));
            AutoCADColor.Add(44, ColorTranslator.FromHtml("#5F7F"));
            AutoCADColor.Add(45, ColorTranslator.FromHtml("#3F6F7F"));
            AutoCADColor.Add(46, ColorTranslator.FromHtml("#394C"));
            AutoCADColor.Add(47, ColorTranslator.FromHtml("#26424C"));
            AutoCADColor.Add(48, ColorTranslator.FromHtml("#1C26"));
            AutoCADColor.Add(49, ColorTranslator.FromHtml("#132126"));
            AutoCADColor.Add(50, ColorTranslator.FromHtml("#FFFF"));
            AutoCADColor.Add(51, ColorTranslator.FromHtml("#7FFFFF"));
            AutoCADColor.Add(52, ColorTranslator.FromHtml("#A5A5"));
            AutoCADColor.Add(53, ColorTranslator.FromHtml("#52A5A5"));
            AutoCADColor.Add(54, ColorTranslator.FromHtml("#7F7F"));
            AutoCADColor.Add(55, ColorTranslator.FromHtml("#3F7F7F"));
            AutoCADColor.Add(56, ColorTranslator.FromHtml("#4C4C"));
            AutoCADColor.Add(57, ColorTranslator.FromHtml("#264C4C"));
            AutoCADColor.Add(58, ColorTranslator.FromHtml("#2626"));
            AutoCADColor.Add(59, ColorTranslator.FromHtml("#132626"));
            AutoCADColor.Add(60, ColorTranslator.FromHtml("#FFBF"));
            AutoCADColor.Add(61, ColorTranslator.FromHtml("#7FFFDF"));
            AutoCADColor.Add(62, ColorTranslator.FromHtml("#A57C"));
            AutoCADColor.Add(63, ColorTranslator.FromHtml("#52A591"));
            AutoCADColor.Add(64, ColorTranslator.FromHtml("#7F5F"));
            AutoCADColor.Add(65, ColorTranslator.FromHtml("#3F7F6F"));
            AutoCADColor.Add(66, ColorTranslator.FromHtml("#4C39"));
            AutoCADColor.Add(67, ColorTranslator.FromHtml("#264C42"));
            AutoCADColor.Add(68, ColorTranslator.FromHtml("#261C"));
            AutoCADColor.Add(69, ColorTranslator.FromHtml("#132621"));
            AutoCADColor.Add(70, ColorTranslator.FromHtml("#FF7F"));
            AutoCADColor.Add(71, ColorTranslator.FromHtml("#7FFFBF"));
            AutoCADColor.Add(72, ColorTranslator.FromHtml("#A552"));
            AutoCADColor.Add(73, ColorTranslator.FromHtml("#52A57C"));
            AutoCADColor.Add(74, ColorTranslator.FromHtml("#7F3F"));
            AutoCADColor.Add(75, ColorTranslator.FromHtml("#3F7F5F"));
            AutoCADColor.Add(76, ColorTranslator.FromHtml("#4C26"));
            AutoCADColor.Add(77, ColorTranslator.FromHtml("#264C39"));
            AutoCADColor.Add(78, ColorTranslator.FromHtml("#2613"));
            AutoCADColor.Add(79, ColorTranslator.FromHtml("#13261C"));
            AutoCADColor.Add(80, ColorTranslator.FromHtml("#FF3F"));
            AutoCADColor.Add(81, ColorTranslator.FromHtml("#7FFF9F"));
            AutoCADColor.Add(82, ColorTranslator.FromHtml("#A529"));
            AutoCADColor.Add(83, ColorTranslator.FromHtml("#52A567"));
            AutoCADColor.Add(84, ColorTranslator.FromHtml("#7F1F"));
            AutoCADColor.Add(85, ColorTranslator.FromHtml("#3F7F4F"));
            AutoCADColor.Add(86, ColorTranslator.FromHtml("#4C13"));
            AutoCADColor.Add(87, ColorTranslator.FromHtml("#264C2F"));
            AutoCADColor.Add(88, ColorTranslator.FromHtml("#2609"));
            AutoCADColor.Add(89, ColorTranslator.FromHtml("#132617"));
            AutoCADColor.Add(90, ColorTranslator.FromHtml("#FF00"));
            AutoCADColor.Add(91, ColorTranslator.FromHtml("#7FFF7F"));
            AutoCADColor.Add(92, ColorTranslator.FromHtml("#A500"));
            AutoCADColor.Add(93, ColorTranslator.FromHtml("#52A552"));
            AutoCADColor.Add(94, ColorTranslator.FromHtml("#7F00"));
            AutoCADColor.Add(95, ColorTranslator.FromHtml("#3F7F3F"));
            AutoCADColor.Add(96, ColorTranslator.FromHtml("#4C00"));
            AutoCADColor.Add(97, ColorTranslator.FromHtml("#264C26"));
            AutoCADColor.Add(98, ColorTranslator.FromHtml("#2600"));
            AutoCADColor.Add(99, ColorTranslator.FromHtml("#132613"));
            AutoCADColor.Add(100, ColorTranslator.FromHtml("#3FFF00"));
            AutoCADColor.Add(101, ColorTranslator.FromHtml("#9FFF7F"));
            AutoCADColor.Add(102, ColorTranslator.FromHtml("#29A500"));
            AutoCADColor.Add(103, ColorTranslator.FromHtml("#67A552"));
            AutoCADColor.Add(104, ColorTranslator.FromHtml("#1F7F00"));
            AutoCADColor.Add(105, ColorTranslator.FromHtml("#4F7F3F"));
            AutoCADColor.Add(106, ColorTranslator.FromHtml("#134C00"));
            AutoCADColor.Add(107, ColorTranslator.FromHtml("#2F4C26"));
            AutoCADColor.Add(108, ColorTranslator.FromHtml("#92600"));
            AutoCADColor.Add(109, ColorTranslator.FromHtml("#172613"));
            AutoCADColor.Add(110, ColorTranslator.FromHtml("#7FFF00"));
            AutoCADColor.Add(111, ColorTranslator.FromHtml("#BFFF7F"));
            AutoCADColor.Add(112, ColorTranslator.FromHtml("#52A500"));
            AutoCADColor.Add(113, ColorTranslator.FromHtml("#7CA552"));
            AutoCADColor.Add(114, ColorTranslator.FromHtml("#3F7F00"));
            AutoCADColor.Add(115, ColorTranslator.FromHtml("#5F7F3F"));
            AutoCADColor.Add(116, ColorTranslator.FromHtml("#264C00"));
            AutoCADColor.Add(117, ColorTranslator.FromHtml("#394C26"));
            AutoCADColor.Add(118, ColorTranslator.FromHtml("#132600"));
            AutoCADColor.Add(119, ColorTranslator.FromHtml("#1C2613"));
            AutoCADColor.Add(120, ColorTranslator.FromHtml("#BFFF00"));
            AutoCADColor.Add(121, ColorTranslator.FromHtml("#DFFF7F"));
            AutoCADColor.Add(122, ColorTranslator.FromHtml("#7CA500"));
            AutoCADColor.Add(123, ColorTranslator.FromHtml("#91A552"));
            AutoCADColor.Add(124, ColorTranslator.FromHtml("#5F7F00"));
            AutoCADColor.Add(125, ColorTranslator.FromHtml("#6F7F3F"));
            AutoCADColor.Add(126, ColorTranslator.FromHtml("#394C00"));
            AutoCADColor.Add(127, ColorTranslator.FromHtml("#424C26"));
            AutoCADColor.Add(128, ColorTranslator.FromHtml("#1C2600"));
            AutoCADColor.Add(129, ColorTranslator.FromHtml("#212613"));
            AutoCADColor.Add(130, ColorTranslator.FromHtml("#FFFF00"));
            AutoCADColor.Add(131, ColorTranslator.FromHtml("#FFFF7F"));
            AutoCADColor.Add(132, ColorTranslator.FromHtml("#A5A500"));
            AutoCADColor.Add(133, ColorTranslator.FromHtml("#A5A552"));
            AutoCADColor.Add(134, ColorTranslator.FromHtml("#7F7F00"));
            AutoCADColor.Add(135, ColorTranslator.FromHtml("#7F7F3F"));
            AutoCADColor.Add(136, ColorTranslator.FromHtml("#4C4C00"));
            AutoCADColor.Add(137, ColorTranslator.FromHtml("#4C4C26"));
            AutoCADColor.Add(138, ColorTranslator.FromHtml("#262600"));
            AutoCADColor.Add(139, ColorTranslator.FromHtml("#262613"));
            AutoCADColor.Add(140, ColorTranslator.FromHtml("#FFBF00"));
            AutoCADColor.Add(141, ColorTranslator.FromHtml("#FFDF7F"));
            AutoCADColor.Add(142, ColorTranslator.FromHtml("#A57C00"));
            AutoCADColor.Add(143, ColorTranslator.FromHtml("#A59152"));
            AutoCADColor.Add(144, ColorTranslator.FromHtml("#7F5F00"));
            AutoCADColor.Add(145, ColorTranslator.FromHtml("#7F6F3F"));
            AutoCADColor.Add(146, ColorTranslator.FromHtml("#4C3900"));
            AutoCADColor.Add(147, ColorTranslator.FromHtml("#4C4226"));
            AutoCADColor.Add(148, ColorTranslator.FromHtml("#261C00"));
            AutoCADColor.Add(149, ColorTranslator.FromHtml("#262113"));
            AutoCADColor.Add(150, ColorTranslator.FromHtml("#FF7F00"));
            AutoCADColor.Add(151, ColorTranslator.FromHtml("#FFBF7F"));
            AutoCADColor.Add(152, ColorTranslator.FromHtml("#A55200"));
            AutoCADColor.Add(153, ColorTranslator.FromHtml("#A57C52"));
            AutoCADColor.Add(154, ColorTranslator.FromHtml("#7F3F00"));
            AutoCADColor.Add(155, ColorTranslator.FromHtml("#7F5F3F"));
            AutoCADColor.Add(156, ColorTranslator.FromHtml("#4C2600"));
            AutoCADColor.Add(157, ColorTranslator.FromHtml("#4C3926"));
            AutoCADColor.Add(158, ColorTranslator.FromHtml("#261300"));
            AutoCADColor.Add(159, ColorTranslator.FromHtml("#261C13"));
            AutoCADColor.Add(160, ColorTranslator.FromHtml("#FF3F00"));
            AutoCADColor.Add(161, ColorTranslator.FromHtml("#FF9F7F"));
            AutoCADColor.Add(162, ColorTranslator.FromHtml("#A52900"));
            AutoCADColor.Add(163, ColorTranslator.FromHtml("#A56752"));
            AutoCADColor.Add(164, ColorTranslator.FromHtml("#7F1F00"));
            AutoCADColor.Add(165, ColorTranslator.FromHtml("#7F4F3F"));
            AutoCADColor.Add(166, ColorTranslator.FromHtml("#4C1300"));
            AutoCADColor.Add(167, ColorTranslator.FromHtml("#4C2F26"));
            AutoCADColor.Add(168, ColorTranslator.FromHtml("#260900"));
            AutoCADColor.Add(169, ColorTranslator.FromHtml("#261713"));
            AutoCADColor.Add(170, ColorTranslator.FromHtml("#FF0000"));
            AutoCADColor.Add(171, ColorTranslator.FromHtml("#FF7F7F"));
            AutoCADColor.Add(172, ColorTranslator.FromHtml("#A50000"));
            AutoCADColor.Add(173, ColorTranslator.FromHtml("#A55252"));
            AutoCADColor.Add(174, ColorTranslator.FromHtml("#7F0000"));
            AutoCADColor.Add(175, ColorTranslator.FromHtml("#7F3F3F"));
            AutoCADColor.Add(176, ColorTranslator.FromHtml("#4C0000"));
            AutoCADColor.Add(177, ColorTranslator.FromHtml("#4C2626"));
            AutoCADColor.Add(178, ColorTranslator.FromHtml("#260000"));
            AutoCADColor.Add(179, ColorTranslator.FromHtml("#261313"));
            AutoCADColor.Add(180, ColorTranslator.FromHtml("#FF003F"));
            AutoCADColor.Add(181, ColorTranslator.FromHtml("#FF7F9F"));
            AutoCADColor.Add(182, ColorTranslator.FromHtml("#A50029"));
            AutoCADColor.Add(183, ColorTranslator.FromHtml("#A55267"));
            AutoCADColor.Add(184, ColorTranslator.FromHtml("#7F001F"));
            AutoCADColor.Add(185, ColorTranslator.FromHtml("#7F3F4F"));
            AutoCADColor.Add(186, ColorTranslator.FromHtml("#4C0013"));
            AutoCADColor.Add(187, ColorTranslator.FromHtml("#4C262F"));
            AutoCADColor.Add(188, ColorTranslator.FromHtml("#260009"));
            AutoCADColor.Add(189, ColorTranslator.FromHtml("#261317"));
            AutoCADColor.Add(190, ColorTranslator.FromHtml("#FF007F"));
            AutoCADColor.Add(191, ColorTranslator.FromHtml("#FF7FBF"));
            AutoCADColor.Add(192, ColorTranslator.FromHtml("#A50052"));
            AutoCADColor.Add(193, ColorTranslator.FromHtml("#A5527C"));
            AutoCADColor.Add(194, ColorTranslator.FromHtml("#7F003F"));
            AutoCADColor.Add(195, ColorTranslator.FromHtml("#7F3F5F"));
            AutoCADColor.Add(196, ColorTranslator.FromHtml("#4C0026"));
            AutoCADColor.Add(197, ColorTranslator.FromHtml("#4C2639"));
            AutoCADColor.Add(198, ColorTranslator.FromHtml("#260013"));
            AutoCADColor.Add(199, ColorTranslator.FromHtml("#26131C"));
            AutoCADColor.Add(200, ColorTranslator.FromHtml("#FF00BF"));
            AutoCADColor.Add(201, ColorTranslator.FromHtml("#FF7FDF"));
            AutoCADColor.Add(202, ColorTranslator.FromHtml("#A5007C"));
            AutoCADColor.Add(203, ColorTranslator.FromHtml("#A55291"));
            AutoCADColor.Add(204, ColorTranslator.FromHtml("#7F005F"));
            AutoCADColor.Add(205, ColorTranslator.FromHtml("#7F3F6F"));
            AutoCADColor.Add(206, ColorTranslator.FromHtml("#4C0039"));
            AutoCADColor.Add(207, ColorTranslator.FromHtml("#4C2642"));
            AutoCADColor.Add(208, ColorTranslator.FromHtml("#26001C"));
            AutoCADColor.Add(209, ColorTranslator.FromHtml("#261321"));
            AutoCADColor.Add(210, ColorTranslator.FromHtml("#FF00FF"));
            AutoCADColor.Add(211, ColorTranslator.FromHtml("#FF7FFF"));
            AutoCADColor.Add(212, ColorTranslator.FromHtml("#A500A5"));
            AutoCADColor.Add(213, ColorTranslator.FromHtml("#A552A5"));
            AutoCADColor.Add(214, ColorTranslator.FromHtml("#7F007F"));
            AutoCADColor.Add(215, ColorTranslator.FromHtml("#7F3F7F"));
            AutoCADColor.Add(216, ColorTranslator.FromHtml("#4C004C"));
            AutoCADColor.Add(217, ColorTranslator.FromHtml("#4C264C"));
            AutoCADColor.Add(218, ColorTranslator.FromHtml("#260026"));
            AutoCADColor.Add(219, ColorTranslator.FromHtml("#261326"));
            AutoCADColor.Add(220, ColorTranslator.FromHtml("#BF00FF"));
            AutoCADColor.Add(221, ColorTranslator.FromHtml("#DF7FFF"));
            AutoCADColor.Add(222, ColorTranslator.FromHtml("#7C00A5"));
            AutoCADColor.Add(223, ColorTranslator.FromHtml("#9152A5"));
            AutoCADColor.Add(224, ColorTranslator.FromHtml("#5F007F"));
            AutoCADColor.Add(225, ColorTranslator.FromHtml("#6F3F7F"));
            AutoCADColor.Add(226, ColorTranslator.FromHtml("#39004C"));
            AutoCADColor.Add(227, ColorTranslator.FromHtml("#42264C"));
            AutoCADColor.Add(228, ColorTranslator.FromHtml("#1C0026"));
            AutoCADColor.Add(229, ColorTranslator.FromHtml("#211326"));
            AutoCADColor.Add(230, ColorTranslator.FromHtml("#7F00FF"));
            AutoCADColor.Add(231, ColorTranslator.FromHtml("#BF7FFF"));
            AutoCADColor.Add(232, ColorTranslator.FromHtml("#5200A5"));
            AutoCADColor.Add(233, ColorTranslator.FromHtml("#7C52A5"));
            AutoCADColor.Add(234, ColorTranslator.FromHtml("#3F007F"));
            AutoCADColor.Add(235, ColorTranslator.FromHtml("#5F3F7F"));
            AutoCADColor.Add(236, ColorTranslator.FromHtml("#26004C"));
            AutoCADColor.Add(237, ColorTranslator.FromHtml("#39264C"));
            AutoCADColor.Add(238, ColorTranslator.FromHtml("#130026"));
            AutoCADColor.Add(239, ColorTranslator.FromHtml("#1C1326"));
            AutoCADColor.Add(240, ColorTranslator.FromHtml("#3F00FF"));
            AutoCADColor.Add(241, ColorTranslator.FromHtml("#9F7FFF"));
            AutoCADColor.Add(242, ColorTranslator.FromHtml("#2900A5"));
            AutoCADColor.Add(243, ColorTranslator.FromHtml("#6752A5"));
            AutoCADColor.Add(244, ColorTranslator.FromHtml("#1F007F"));
            AutoCADColor.Add(245, ColorTranslator.FromHtml("#4F3F7F"));
            AutoCADColor.Add(246, ColorTranslator.FromHtml("#13004C"));
            AutoCADColor.Add(247, ColorTranslator.FromHtml("#2F264C"));
            AutoCADColor.Add(248, ColorTranslator.FromHtml("#90026"));
            AutoCADColor.Add(249, ColorTranslator.FromHtml("#171326"));
            AutoCADColor.Add(250, ColorTranslator.FromHtml("#545454"));
            AutoCADColor.Add(251, ColorTranslator.FromHtml("#767676"));
            AutoCADColor.Add(252, ColorTranslator.FromHtml("#989898"));
            AutoCADColor.Add(253, ColorTranslator.FromHtml("#BABABA"));
            AutoCADColor.Add(254, ColorTranslator.FromHtml("#DCDCDC"));
            AutoCADColor.Add(255, ColorTranslator.FromHtml("#FFFFFF"));
            // Entries 10 to 249 are stored blue, green, red, so their red and blue are swapped back.
            for (int i = 10; i < 250; i++)
                AutoCADColor[i] = Color.FromArgb(AutoCADColor[i].B, AutoCADColor[i].G, AutoCADColor[i].R);
        }
    }
}
