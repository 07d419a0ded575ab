using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Rectangle = IXRARIX.BaseDesigner.Drawing.Rectangle;

namespace IXRARIX.CADImportExport
{
    public class RealDWGExport
    {
        public Size MaxExtents { get; set; } = new Size(2400, 1700);
        private const double dtr = 0.017453292519943295;

        private EntityManager entMgr;
        protected BaseDesigner.BaseDesigner designer;

        private List<Layer> fileLayers; //everything on one list in the end.
        private Dictionary<int, Layer> fileLayerDict;
        private List<Arc> fileArcs;
        private List<Arc> fileCircles;
        private List<Polyline> fileLines; //Lines are saved as lines, but created as polylines. 
        private List<Spline> fileSplines;
        private List<Rectangle> fileRects;
        private List<Text> fileText = new List<Text>(); //Text is separated by DText and MText because they create with different things.
        private List<Text> fileMText = new List<Text>();
        private List<ImageFrame> fileImages = new List<ImageFrame>(); //Images
        private List<System.Drawing.Rectangle> imageBounds = new List<System.Drawing.Rectangle>(); // Image bounding boxes, used to recolor them back to black in ACAD.

        private Dictionary<BlockDefinition, List<BlockInsert>> fileBlocks;
        private Dictionary<BlockDefinition, List<BlockInsert>> nestedBlocks;

        private bool UseMTextExport = true; // MText has black background and breaks our auto generated icons

        //Export the static file
        public bool RealDWGExportFile(string cadFilename, string scratchDirectory, EntityManager entityManager, BaseDesigner.BaseDesigner hostDesigner, string VisualVersion, int fileFormatEnum)
        {
            entMgr = entityManager;
            designer = hostDesigner;

            // Prepare the lists of drawing information we want to export
            UpdateStatus("Starting Export");
            UpdateStatus("Preparing Entities");
            PrepareLists();

            UpdateStatus("Writing intermidiate file");
            // The name is a GUID so that exports running at the same time never write over each
            // other's intermediate file. scratchDirectory is joined by simple concatenation, so it
            // must end with a path separator.
            string outFile = scratchDirectory + Guid.NewGuid().ToString() + ".bin";            

            // The writer must be disposed before the converter starts, so that the file is flushed
            // and no longer locked.
            using (BinaryWriter bw = new BinaryWriter(File.Open(outFile, FileMode.Create)))
            {
                //Write filename into the binary intermidate file, IF we want a local location, we write this path to the file.
                BinaryFileWriter.WriteRLEString(bw, cadFilename);
                WriteFile(bw, cadFilename, fileFormatEnum);
            }

            UpdateStatus("Writing to dwg file");

            /*For Legacy version supporting*/
            ProcessStartInfo converterStartInfo = new ProcessStartInfo();

            converterStartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            converterStartInfo.FileName = ConverterExe.GetLocation(VisualVersion);
            converterStartInfo.Arguments = " -export \"" + outFile + "\" \"" + cadFilename + "\"";

            if (string.IsNullOrEmpty(converterStartInfo.FileName)) //Allow Hard Coded Location for better updating.
            {
                converterStartInfo.FileName = @"C:\Program Files (x86)\Example Vendor\Visual Lighting 2020\RealDWG\RealDWGConverter.exe";
            }

            if (!File.Exists(converterStartInfo.FileName))
            {
                /*defaults to Visual 2020 install path, fallback to Visual 2019 path.*/
                converterStartInfo.FileName = converterStartInfo.FileName.Replace("2020", "2019");
            }

            if (!File.Exists(converterStartInfo.FileName))
            {
                // Without a host designer there is no UI to report to, so a missing converter
                // throws instead of returning false.
                if (designer != null)
                {
                    //desgin must be running from visual and the exe should have been shipped, so this should never happen
                    //But if it does need to move it to common designer folder as intended.
                    designer.UI.ShowMessageBox("Cannot export to CAD", "Converter exe is missing from: " + converterStartInfo.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    throw new Exception("Converter exe is missing from: " + converterStartInfo.FileName);
                }
                return false;
            }

            try
            {
                using (Process exeProcess = Process.Start(converterStartInfo))
                {
                    // The wait blocks until the converter exits. Its exit code is not checked, so
                    // a failed conversion still counts as success here.
                    exeProcess.WaitForExit();
                }
            }
            catch (Exception e)
            {
                // When the converter fails to start, the intermediate file is not deleted.
                UpdateStatus(e.Message);
                return false;
            }
            

            UpdateStatus("Cleaning up temp files");
            System.IO.File.Delete(outFile); //Clean up intermidiate file

            UpdateStatus("Export complete");
            return true;
        }

        private void PrepareLists()
        {
            fileLayers = entMgr.GetAllLayersFlattened();
            fileLayerDict = fileLayers.ToDictionary(x => x.ID, x => x);

            //Organize Entities into Lists by Type.
            List<Arc> arcs = entMgr.GetAllType<Arc>();
            fileArcs = new List<Arc>();
            fileCircles = new List<Arc>();

            foreach (Arc testArc in arcs)
            {
                // A span over 359 degrees is treated as a full circle, for example start 0 and end
                // 360. Negative spans count too, because the absolute value is used.
                if (Math.Abs(testArc.EndAngle - testArc.StartAngle) > 359.0)
                {
                    fileCircles.Add(testArc);
                }
                else
                {
                    fileArcs.Add(testArc);
                }
            }

            fileLines = entMgr.GetAllType<Polyline>();
            // Rooms are added to the polyline list, so they are written as lines.
            fileLines.AddRange(entMgr.GetAllType<Room>());
            fileSplines = entMgr.GetAllType<Spline>();
            BreakUpLongSplines(ref fileSplines);
            fileRects = entMgr.GetAllType<Rectangle>();

            //Add rectangles convert them to lines
            GetRectangleLines(fileRects, ref fileLines);

            foreach (Text t in entMgr.GetAllType<Text>())
            {
                if (t != null && !string.IsNullOrWhiteSpace(t.Content))
                {
                    if (UseMTextExport && t.Width > 0)
                    {
                        fileMText.Add(t);
                    }
                    else
                    {
                        fileText.Add(t);
                    }
                }
            }

            foreach (ImageFrame imf in entMgr.GetAllType<ImageFrame>())
            {
                // These bounds are truncated to ints. ForceACADBlack tests points against them so
                // that black lines over images can be flagged.
                imageBounds.Add(new System.Drawing.Rectangle((int)imf.Basepoint.X, (int)imf.Basepoint.Y, (int)imf.Width, (int)imf.Length));
                fileImages.Add(imf);
            }
            // Nested references below are resolved for every definition that is placed directly,
            // so their inserts can be added to this lookup.
            fileBlocks = entMgr.GetBlockLookup();

            //Track nested references to be added to the main list
            nestedBlocks = new Dictionary<BlockDefinition, List<BlockInsert>>();

            //Update for faster access.
            HashSet<int> definitionIDs = new HashSet<int>();
            foreach (BlockDefinition blk in fileBlocks.Keys)
            {
                definitionIDs.Add(blk.ID);
                Dictionary<BlockDefinition, List<BlockInsert>> references = NestedReferences(blk);

                //for each blockdef
                //   switch the reference.
                //   make sure it gets added.

                foreach (BlockDefinition d in references.Keys)
                {
                    //Check if we've seen this ID before.
                    if (!nestedBlocks.ContainsKey(d))
                    {
                        //If it has an Id clash, but didn't go through to the end, copy the blkdef, change the ID, and add it to the dictionary.
                        if (definitionIDs.Contains(d.ID))
                        {
                            BlockDefinition b2 = (BlockDefinition)d.DeepCopy();
                            entMgr.ChangeEntityID(b2);

                            //Go through all items in the block list.
                            foreach (BlockInsert blkinst in references[d])
                            {
                                blkinst.BlockReference = b2;
                            }
                            nestedBlocks.Add(b2, references[d]);
                            definitionIDs.Add(b2.ID);
                        }
                        else { 
                            // Then add it to the list;
                            nestedBlocks.Add(d, references[d]);
                            definitionIDs.Add(d.ID);
                          }
                    }
                    else
                    {
                        //If we have seen it before, add the block instances to the list. 
                        nestedBlocks[d].AddRange(references[d]);
                    }
                }
            }

            // Nested definitions are merged into fileBlocks so that WriteBlocks emits a definition
            // for each one. WriteBlocks writes zero top-level instances for them, because their
            // inserts are written under the parent block instead.
            foreach (BlockDefinition blk in nestedBlocks.Keys)
            {
                if (!fileBlocks.ContainsKey(blk))
                {
                    //If it isn't already in the list, add it
                    fileBlocks.Add(blk, nestedBlocks[blk]);
                }
                else
                {
                    //Else add all the references
                    fileBlocks[blk].AddRange(nestedBlocks[blk]);
                }
            }

        }

        //For long splines, break them up into smaller segments that can be imported and drawn correctly in ACAD.
        private void BreakUpLongSplines(ref List<Spline> splines)
        {
            List<Spline> splinesToAdd = new List<Spline>();
            List<Spline> splinesToRemove = new List<Spline>();

            foreach (Spline s in splines)
            {
                // Splines with exactly four entries are written unchanged. Longer ones are split
                // into consecutive groups of four, for example 12 entries give 3 splines.
                if (s.CombinedKnotsCps.Length > 4)
                {
                    splinesToRemove.Add(s);
                    for (int i = 0; i < s.CombinedKnotsCps.Length; i += 4)
                    {
                        //Deep copy a new spline, we need to take the full group of 4 cps, 4 knots, and the order to get it to draw correctly in ACAD.
                        Spline s2 = (Spline)s.DeepCopy();
                        // This assumes the length is a multiple of four. A length such as 6 would
                        // index past the end on the second group.
                        s2.CombinedKnotsCps = new Vector3[] { s.CombinedKnotsCps[i], s.CombinedKnotsCps[i + 1], s.CombinedKnotsCps[i + 2], s.CombinedKnotsCps[i + 3] };

                        splinesToAdd.Add(s2);
                    }
                }
            }

            // Removal is done after the loop, because changing the list while iterating it with
            // foreach would throw.
            foreach (Spline r in splinesToRemove)
            {
                splines.Remove(r);
            }
            splines.AddRange(splinesToAdd);
        }

        //expects the layer to exist in the list before calling this function, this is robust to that unless a layer name is injected into the entity. 
        private Layer WriteColor(BinaryWriter bw, Entity ent, bool exportACADBlack = false)
        {
            Layer entLayer = null;
            // Entities whose layer ID is not in the flattened layer list are written as
            // layer-defined, the same as when no layers exist.
            if (fileLayers.Count() > 0 && fileLayerDict.ContainsKey(ent.Layer))
            {
                entLayer = fileLayerDict[ent.Layer];
            }

            if (entLayer != null)
            {
                if (entLayer.ColorMode == Layer.ColorModes.ByLayer)
                {
                    BinaryFileWriter.WriteColor(bw, ent.Color, false, false, true, exportACADBlack);
                }
                else
                {

                    // The flag positions passed to BinaryFileWriter.WriteColor select the color
                    // source. The reader expects them in this exact order.
                    BinaryFileWriter.WriteColor(bw, ent.Color, false, true, false, exportACADBlack);
                }
            }
            else
            {
                BinaryFileWriter.WriteColor(bw, ent.Color, false, false, true, exportACADBlack);
            }

            return entLayer;
        }

        //Collect the lines of the given block inserts, transformed into drawing space.
        private void GetBlockLines(IList<BlockInsert> blocks, BlockInsert parent = null)
        {
            //Iterate thought all blocks
            foreach (BlockInsert insert in blocks)
            {

                //if the block def exists in the block list.
                //Verify there are entities inside of the block.
                if (insert.BlockReference != null && insert.BlockReference.Symbol != null)
                {
                    //Iterate each block
                    foreach (Entity e in insert.BlockReference.Symbol)
                    {
                        if (e is Polyline)
                        {
                            Polyline pl = (Polyline)e.DeepCopy();
                            if (parent != null)
                            {
                                //Rotate the blocks
                                if (Math.Abs(parent.Orientation) > 0.25)
                                {
                                    pl.Rotate(new Vector3(0, 0, 0), parent.Orientation);
                                    if (Math.Abs(insert.Orientation) > 0.25)
                                        pl.Rotate(parent.Basepoint, insert.Orientation);
                                }

                                //Scale the blocks
                                if (Math.Abs(parent.ShapeScale - 1.0) > 0.05)
                                {
                                    pl.Scale(new Vector3(), parent.ShapeScale, parent.ShapeScale);
                                    if (Math.Abs(insert.ShapeScale - 1.0) > 0.05)
                                        pl.Scale(parent.Basepoint, insert.ShapeScale, insert.ShapeScale);
                                }
                            }
                            else
                            {
                                if (Math.Abs(insert.Orientation) > 0.25)
                                    pl.Rotate(new Vector3(0, 0, 0), insert.Orientation);
                                if (Math.Abs(insert.ShapeScale - 1.0) > 0.05)
                                    pl.Scale(new Vector3(), insert.ShapeScale, insert.ShapeScale);

                            }
                            //Move the blocks
                            if (parent != null)
                            {
                                pl.Move(parent.Basepoint);
                                // Under a parent, the child's offset is scaled by the parent
                                // scale. For example, an offset of (10,0) at parent scale 2 moves
                                // the line by (20,0) after the parent basepoint.
                                pl.Move(insert.Basepoint * parent.ShapeScale);
                            }
                            else
                            {
                                pl.Move(insert.Basepoint);
                            }

                            //Change the color to be the block color
                            pl.Layer = insert.Layer;

                            //Add the Block Line to the list!
                            fileLines.Add(pl);
                        }
                        else if (e is BlockInsert)
                        {
                            //We only support single level nested blocks
                            GetBlockLines(new BlockInsert[] { (BlockInsert)e}, insert);
                        }
                    }
                }
            }
        }

        private void GetRectangleLines(List<Rectangle> rects, ref List<Polyline> lines)
        {
            foreach (Rectangle r in rects)
            {
                Polyline p = new Polyline(-1, r.GetVerticies());
                p.Color = r.Color;
                p.Style = r.Style;

                lines.Add(p);
            }
        }

        private void WriteFile(BinaryWriter bw, string fileName, int fileFormatEnum)
        {
            //Write header, and then write out file. 
            //HEader information.
            bw.Write(2); //Script Version

            //Write Metric by default.
            bw.Write(0);

            // Any extension other than .dwg, including none, is flagged as DXF.
            if (Path.GetExtension(fileName).ToLower() == ".dwg")
            {
                bw.Write(0);
            }
            else
            {
                bw.Write(1); //For dxf
            }

            bw.Write(fileFormatEnum); //for DWG -->1

            //I believe these are the x1, y1 and x2,y2 bounds of the drawing on the screen.
            bw.Write(Convert.ToDouble(0));
            bw.Write(Convert.ToDouble(0));
            bw.Write(Convert.ToDouble(MaxExtents.Width));
            bw.Write(Convert.ToDouble(MaxExtents.Height));

            //This counts how many entities we need to read through the whole file. (Text/Lines/Blocks). Should not apply to layers, since they handled separately.
            //Originally used for updating a progress form which is essentially disabled now.
            int count = fileLayers.Count() + fileArcs.Count() + fileCircles.Count() + fileSplines.Count() + fileLines.Count() + 
                        fileText.Count() + fileBlocks.Count() + fileImages.Count();
            bw.Write(count);

            //Write the layers // Create first in original autodesk enviroment
            WriteLayers(bw);

            //Write Entities... // Create in final enviroment
            WriteArcs(bw, fileArcs);
            WriteSplines(bw, fileSplines);
            WriteCircles(bw, fileCircles);
            WriteFaces(bw);
            WriteLines(bw, fileLines);
            WriteDText(bw, fileText);
            WriteMText(bw, fileMText);

            //Export images
            WriteImages(bw, fileImages);

            WriteBlocks(bw);
        }

        private bool ForceACADBlack(double x, double y, System.Drawing.Color entColor)
        {
            // Only exact black is checked, and only at the given point. For a line, that point is
            // its first vertex.
            if (entColor == System.Drawing.Color.Black)
            {
                // White in visual = black in acad.
                foreach(System.Drawing.Rectangle imfRect in imageBounds)
                {
                    if (imfRect.Contains((int)x, (int)y))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        #region Writing Functions
        public void UpdateStatus(string message)
        {
            if (designer != null)
            {
                designer.UI.RaiseUpdateUIStatus1(message);
            }
        }

        private void WriteLayers(BinaryWriter bw)
        {
            bw.Write(fileLayers.Count());
            foreach (Layer l in fileLayers)
            {
                //write the string name Layer name
                BinaryFileWriter.WriteRLEString(bw, l.Name);
                //Write the Layer ID
                BinaryFileWriter.WriteInt(bw, l.ID);
                //Write the Color
                BinaryFileWriter.WriteColor(bw, l.Color, false, l.ColorMode != Layer.ColorModes.ByLayer, true, false);
                //Write Mode
                BinaryFileWriter.WriteBool(bw, l.Mode != Layer.Modes.Editable);
                // Both flags are stored inverted: the first is true when the layer is not Editable
                // (on), and the second is true when it is not Hidden (frozen).
                BinaryFileWriter.WriteBool(bw, l.Mode != Layer.Modes.Hidden); //Frozen Layer Option
            }
        }

        private void WriteArcs(BinaryWriter bw, IList<Arc> arcs, BlockDefinition blkdef = null)
        {
            double ExtrussionThickness = 0.0;

            //Write number of arcs
            bw.Write(arcs.Count);

            //Write Each Arc
            //Requires StartAngle, EndAngle, Mid Point, Start Point, Thickness, Radius, Color, etc
            foreach(Arc arc in arcs)
            {
                //Write ARC type properties (Layer, Color, Linetype Scale, Graphical, Space, Invisible)

                //For block definitions, the block def overrides the color scheme.
                if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
                {
                   BinaryFileWriter.WriteProperties(bw, arc, WriteColor(bw, blkdef), arc.Style);
                }
                else
                {
                   BinaryFileWriter.WriteProperties(bw, arc, WriteColor(bw, arc), arc.Style);
                }

                //Write Center
                BinaryFileWriter.Write3D(bw, arc.Basepoint);

                //write EndAngle
                bw.Write(arc.EndAngle * dtr);

                //Write Normal
                BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 1));

                //Write Radius
                bw.Write(arc.Radius);

                //Write StartAngle
                bw.Write(arc.StartAngle * dtr);

                //Last Element
                bw.Write(ExtrussionThickness);
            }  
        }

        private void WriteSplines(BinaryWriter bw, IList<Spline> splines, BlockDefinition blkdef = null)
        {
            bw.Write(splines.Count());

            foreach (Spline spline in splines)
            {
                //Write ARC type properties (Layer, Color, Linetype Scale, Graphical, Space, Invisible)
                if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
                {
                    BinaryFileWriter.WriteProperties(bw, spline, WriteColor(bw, blkdef), spline.Style);
                }
                else
                {
                    BinaryFileWriter.WriteProperties(bw, spline, WriteColor(bw, spline), spline.Style);
                }

                // Each entry is written as a 3D point with no count in front, so the reader relies
                // on the fixed group of four from BreakUpLongSplines.
                foreach (Vector3 v in spline.CombinedKnotsCps)
                {
                    //Write the knots / cps Structure 
                    BinaryFileWriter.Write3D(bw, v);
                }
            }
        }

        private void WriteCircles(BinaryWriter bw, IList<Arc> circles, BlockDefinition blkdef = null)
        {

            bw.Write(circles.Count);

            foreach (Arc arc in circles)
            {
                //Write ARC type properties (Layer, Color, Linetype Scale, Graphical, Space, Invisible)
                if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
                {
                    BinaryFileWriter.WriteProperties(bw, arc, WriteColor(bw, blkdef), arc.Style);
                }
                else
                {
                    BinaryFileWriter.WriteProperties(bw, arc, WriteColor(bw, arc), arc.Style);
                }

                BinaryFileWriter.Write3D(bw, arc.Basepoint);
                BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 1));
                bw.Write(arc.Radius);
                bw.Write(Convert.ToDouble(arc.Style.Thickness));
            }
        }

        private void WriteFaces(BinaryWriter bw)
        {
            // No faces are exported, but their zero count keeps the section in the record stream.
            bw.Write(0);
        }
        //Templinepts as polylines for writing purposes

        private void WriteLines(BinaryWriter bw, List<Polyline> lines, BlockDefinition blkdef = null)
        {

            //Lines with Unique ID's are grouped individually as sections
            BinaryFileWriter.WriteInt(bw, lines.Count());
            foreach (Polyline line in lines)
            {
               
                //Write Layer Color
                if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
                {
                    BinaryFileWriter.WriteProperties(bw, line, WriteColor(bw, blkdef), line.Style);
                }
                else
                {
                    //Lines can only be drawn with black in ACAD, so if it will be black in visual (has image) 
                    //Then we need to write it out as white so it can be recolored correctly.
                    bool blackOverride = false;
                    if (line.Vertices.Count() > 0)
                    {
                        // An empty polyline is never forced to black.
                        blackOverride = ForceACADBlack(line.Vertices[0].X, line.Vertices[0].Y, line.Color);
                    }

                    BinaryFileWriter.WriteProperties(bw, line, WriteColor(bw, line, blackOverride), line.Style);
                }
                
                //Closed
                BinaryFileWriter.WriteBool(bw, line.Closed);

                //Write normal information
                BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 1)); // Normal Vector (directionm out of screen line is in)

                //Write elevation information
                BinaryFileWriter.WriteInt(bw, 0);

                //*************************************
                // Write line segments------
                bw.Write(Convert.ToDouble(line.Style.Thickness));

                //Write the vertices
                BinaryFileWriter.WriteInt(bw, line.Vertices.Count());
                BinaryFileWriter.Write3DArray(bw, line.Vertices);
            }

        }

        private void WriteDText(BinaryWriter bw, List<Text> texts, BlockDefinition blkdef = null, bool ShiftTxt = true)
        {
            //New Text C# comments need to UTF16 be handled.
            bw.Write(texts.Count());

            foreach (Text txt in texts)
            {
                WriteSingleText(bw, txt, blkdef, ShiftTxt);
            }
        }

        private void WriteSingleText(BinaryWriter bw, Text txt, BlockDefinition blkdef = null, bool ShiftTxt = true)
        {

            //Write common properties
            if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
            {
                BinaryFileWriter.WriteProperties(bw, txt, WriteColor(bw, blkdef), txt.Style);
            }
            else
            {
                BinaryFileWriter.WriteProperties(bw, txt, WriteColor(bw, txt), txt.Style);
            }

            //Writing from MText was 1.8 and from DText was 2.5
            Vector3 shift = new Vector3();
            if (ShiftTxt)
            {
                // Block attribute text passes ShiftTxt false, so it is written at its exact
                // basepoint.
                shift = GetTextShift(txt, 2.5f);
            }

            // The first insert point is always the origin. The real position goes into the second
            // alignment point, shifted by a fraction of the font size.
            BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 0)); //Insert point of text (x,y,z)      
            bw.Write(Convert.ToDouble(txt.Font.Size)); // Text Height
            BinaryFileWriter.WriteInt(bw, 0); // Text Style
            BinaryFileWriter.WriteInt(bw, 1); // Verticality of text
            BinaryFileWriter.WriteInt(bw, 0); //Text Generation Flags
            BinaryFileWriter.WriteInt(bw, 0); //Horizontal Justification
            BinaryFileWriter.WriteInt(bw, GetDTextAlignment(txt)); //Vertical Justification                   

            //Write Alignment Point
            BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 1));
            bw.Write(0.0);

            BinaryFileWriter.Write3D(bw, txt.Basepoint + shift); //Second Alignment Point

            // The orientation in degrees is written in radians into the field labeled as the
            // oblique angle.
            bw.Write(txt.Orientation * Math.PI / 180); //Oblique Angle
            BinaryFileWriter.WriteRLEString(bw, txt.Content); //Text String, which yes can go beyond this textlength.
            BinaryFileWriter.WriteInt(bw, 0);
            bw.Write((Double)1);
            BinaryFileWriter.WriteRLEString(bw, txt.Font.FontFamily.Name); //Font

        }

        private void WriteMText(BinaryWriter bw, List<Text> texts, BlockDefinition blkdef = null)
        {
            //New Text C# comments need to UTF16 be handled.
            bw.Write(texts.Count());

            foreach (Text txt in texts)
            {
                //Write common properties
                if (blkdef != null && blkdef.Color != System.Drawing.Color.Empty)
                {
                    BinaryFileWriter.WriteProperties(bw, txt, WriteColor(bw, blkdef), txt.Style);
                }
                else
                {
                    BinaryFileWriter.WriteProperties(bw, txt, WriteColor(bw, txt), txt.Style);
                }

                //Writing from MText was 1.8 and from DText was 2.5
                Vector3 shift = GetTextShift(txt, 2f);

                BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 0)); //Insert point of text (x,y,z)      
                bw.Write(Convert.ToDouble(txt.Font.Size)); // Text Height
                BinaryFileWriter.WriteInt(bw, 0); // Text Style
                BinaryFileWriter.WriteInt(bw, 1); // Verticality of text
                BinaryFileWriter.WriteInt(bw, 0); //Text Generation Flags
                BinaryFileWriter.WriteInt(bw, 0); //Horizontal Justification
                BinaryFileWriter.WriteInt(bw, GetMTextAlignment(txt)); //Vertical Justification                   

                //Write Alignment Point
                BinaryFileWriter.Write3D(bw, new Vector3(0, 0, 1));
                bw.Write(0.0);

                BinaryFileWriter.Write3D(bw, txt.Basepoint + shift); //Second Alignment Point

                bw.Write(txt.Orientation * Math.PI / 180); //Oblique Angle
                BinaryFileWriter.WriteRLEString(bw, txt.Content); //Text String, which yes can go beyond this textlength.
                BinaryFileWriter.WriteInt(bw, 0);
                bw.Write((Double)1);
                bw.Write(Convert.ToDouble(txt.Width)); //Reference Rectangle Width
            }
        }

        //Get the vector that needs to be added to a text basepoint for the text to appear in the middle, given an uneven number of characters
        private Vector3 GetTextShift(Text txt, float scaleRatio)
        {
            //Write text ends at the middle of the character, but if it starts at the center of the character create a hole
            Vector3 shiftLoc = new Vector3();
            // The shift is one font-size divided by scaleRatio, applied along the text direction.
            // For example, size 10 with ratio 2.5 moves Top text 4 units up at orientation 0, and
            // any non-centered text 4 units along the baseline.
            double ori = txt.Orientation * Math.PI / 180;

            //Shift the text by a fraction of the font size vertically and horizontally, along the text orientation.

            if (txt.VerticalAlignment != Text.VAlign.Center)
            {
                if (txt.VerticalAlignment == Text.VAlign.Top)
                {
                    shiftLoc.Y += Math.Cos(ori) * txt.Font.Size / scaleRatio;
                    shiftLoc.X -= Math.Sin(ori) * txt.Font.Size / scaleRatio;
                }
                if (txt.VerticalAlignment == Text.VAlign.Bottom)
                {
                    shiftLoc.Y -= Math.Cos(ori) * txt.Font.Size / scaleRatio;
                    shiftLoc.X += Math.Sin(ori) * txt.Font.Size / scaleRatio;
                }
            }

            if (txt.HorizontalAlignment != Text.HAlign.Center)
            {
                // Left and Right alignments are shifted in the same positive direction. Only
                // Center is left unshifted.
                shiftLoc.X += Math.Cos(ori) * txt.Font.Size / scaleRatio;
                shiftLoc.Y += Math.Sin(ori) * txt.Font.Size / scaleRatio;
            }

            return shiftLoc;
        }

        private int GetDTextAlignment(Text txt)
        {
            if (txt.HorizontalAlignment == Text.HAlign.Left)
            {
                if (txt.VerticalAlignment == Text.VAlign.Bottom)
                    return 6;
                if (txt.VerticalAlignment == Text.VAlign.Center)
                    return 9;
                if (txt.VerticalAlignment == Text.VAlign.Top)
                    return 12;
            }
            if (txt.HorizontalAlignment == Text.HAlign.Center)
            {
                if (txt.VerticalAlignment == Text.VAlign.Bottom)
                    return 7;
                if (txt.VerticalAlignment == Text.VAlign.Center)
                    return 10;
                if (txt.VerticalAlignment == Text.VAlign.Top)
                    return 13;
            }
            if (txt.HorizontalAlignment == Text.HAlign.Right)
            {
                if (txt.VerticalAlignment == Text.VAlign.Bottom)
                    return 8;
                if (txt.VerticalAlignment == Text.VAlign.Center)
                    return 11;
                if (txt.VerticalAlignment == Text.VAlign.Top)
                    return 14;
            }

            // Any combination not covered above returns 0.
            return 0;
        }

        private int GetMTextAlignment(Text txt)
        {
            // The codes are 1 to 9 in rows of three: Bottom is 1, Middle is 4 and Top is 7, plus 0
            // for Left, 1 for Center or 2 for Right. For example, Middle Right gives 6.
            int mTextAlign = 1;

            switch (txt.VerticalAlignment)
            {
                case Text.VAlign.Bottom:
                    mTextAlign = 1;
                    break;
                case Text.VAlign.Center:
                    mTextAlign = 4;
                    break;
                case Text.VAlign.Top:
                    mTextAlign = 7;
                    break;

            }
            switch (txt.HorizontalAlignment)
            {
                case Text.HAlign.Center:
                    mTextAlign = mTextAlign + 1;
                    break;
                case Text.HAlign.Right:
                    mTextAlign = mTextAlign + 2;
                    break;
            }
            return mTextAlign;
        }

        private void WriteImages(BinaryWriter bw, List<ImageFrame> fileImages)
        {
            bw.Write(fileImages.Count);

            foreach (ImageFrame imf in fileImages)
            {
                BinaryFileWriter.WriteRLEString(bw, Path.GetFileNameWithoutExtension(imf.Filename));
                BinaryFileWriter.WriteRLEString(bw, imf.Filename);

                //always write out the layer that exists in the layer list. 
                Layer imageLayer = null;
                if (fileLayers.Count() > 0 && fileLayerDict.ContainsKey(imf.Layer))
                {
                    imageLayer = fileLayerDict[imf.Layer];
                    BinaryFileWriter.WriteRLEString(bw, imageLayer.Name);
                }
                else
                {
                    BinaryFileWriter.WriteRLEString(bw, string.Empty);
                }

                //Write InsertionCoordinates
                bw.Write(Convert.ToDouble(imf.Basepoint.X));
                bw.Write(Convert.ToDouble(imf.Basepoint.Y));
                bw.Write(Convert.ToDouble(0));

                //Write U Vector
                bw.Write(Convert.ToDouble(1));
                bw.Write(Convert.ToDouble(0));
                bw.Write(Convert.ToDouble(0));

                //Write V Vector
                bw.Write(Convert.ToDouble(0));
                bw.Write(Convert.ToDouble(1));
                bw.Write(Convert.ToDouble(0));

                //Write Image Size
                bw.Write(Convert.ToDouble((imf.Length)));
                bw.Write(Convert.ToDouble(imf.Width));

                //Write Image Transparency
                bw.Write(255);

                //Write Fade
                bw.Write(50);

                //Write Brightness
                bw.Write(50);

                //Write contrast
                bw.Write(50);

                //Write Image Clipped
                bw.Write(0);
            }
        }

        private void WriteBlocks(BinaryWriter bw)
        {
            HashSet<string> productLabels = new HashSet<string>();
            bw.Write(fileBlocks.Keys.Count());

            foreach (BlockDefinition blkdef in fileBlocks.Keys)
            {
                //Deep Copy the block to modify it to have the proper colors for ACAD. 
                //From visual export all non specified color properties to black, and force black to be black
                //This then gets exported as black on import, and we can then map it back to white and properties workspace color?
                //Really its just creating the inverse block colors, and then this should work.
                BlockDefinition blk = (BlockDefinition)blkdef.DeepCopy();

                // The layer color override is applied to the copy only, so the designer's
                // definition keeps its own color.
                if (fileLayerDict.ContainsKey(blkdef.Layer))
                {
                    System.Drawing.Color? laycolor = entMgr.Layers.GetColorOverride(blkdef.Layer);
                    if (laycolor.HasValue)
                    {
                        blk.Color = laycolor.Value;
                    }
                }

                bool productFlag = false;
                if (fileBlocks[blkdef].Count > 0 && fileBlocks[blkdef][0] is ProductInsert)
                {
                    string pLabel = entMgr.GetProductLabel((ProductInsert)fileBlocks[blkdef][0]);

                    if (!string.IsNullOrEmpty(pLabel))
                    {
                        productFlag = true;
                        // Product labels can repeat, so a later block with the same label gets
                        // "_ID" appended to keep block names unique. For example, label L on block
                        // 42 becomes "L_42".
                        if (productLabels.Contains(pLabel))
                        {
                            BinaryFileWriter.WriteRLEString(bw, pLabel + "_" + blkdef.ID.ToString());
                        }
                        else
                        {
                            BinaryFileWriter.WriteRLEString(bw, pLabel);
                            productLabels.Add(pLabel);
                        }
                    }
                }

                // A block without a product label is named by its numeric ID.
                if(!productFlag)
                {
                    BinaryFileWriter.WriteRLEString(bw, blkdef.ID.ToString());
                }

                //Write out a unique block ID allowing multiple blocks of the same name throughout the file.
                BinaryFileWriter.WriteInt(bw, blkdef.ID);

                //Write all arcs, splines, circles, solids, and lines and text in the nested block. 
                //Full 360 degree arcs are written as circles; circles with a transparent fill are skipped.
                List<Arc> arcs = blkdef.Symbol.OfType<Arc>().ToList();
                List<Arc> arcsNormal = new List<Arc>();
                List<Arc> circles = new List<Arc>();
                foreach (Arc a in arcs)
                {
                    if (Math.Abs(a.EndAngle - a.StartAngle) > 359.0)
                    {
                        // Full circles whose fill is solid and fully transparent are skipped.
                        if (a.Fill.hasFill && a.Fill.Solid == System.Drawing.Color.FromArgb(0, 0, 0, 0))
                        {
                            continue;
                        }
                        circles.Add(a);
                    }
                    else
                    {
                        arcsNormal.Add(a);
                    }
                }

                WriteArcs(bw, arcsNormal,blk);

                //Break up any long splines here, but don't really manipulate the structure object (just the reference temporarily)

                List<Spline> splines = blkdef.Symbol.OfType<Spline>().ToList();
                BreakUpLongSplines(ref splines);

                WriteSplines(bw, splines ,blk);
                WriteCircles(bw, circles ,blk);
                WriteFaces(bw);

                List<Polyline> blkpl = blkdef.Symbol.OfType<Polyline>().ToList();
                List<Rectangle> rectpl = new List<Rectangle>();
                EntityManager.GetTypeFromEnts<Rectangle>(blkdef.Symbol,ref rectpl);
                // Filled rectangles in blocks are not turned into lines.
                GetRectangleLines(rectpl.Where(x => x.Fill.hasFill == false).ToList(),ref blkpl);
                WriteLines(bw,blkpl,blk);

                List<Text> blkText = blkdef.Symbol.OfType<Text>().ToList(); // mix of mtext and dtext.
                List<Text> DTexts = new List<Text>();
                List<Text> MTexts = new List<Text>();
                foreach (Text t in blkText)
                {
                    if (!string.IsNullOrWhiteSpace(t.Content))
                    {
                        if (UseMTextExport && t.Width > 0)
                        {
                            MTexts.Add(t);
                        }
                        else
                        {
                            DTexts.Add(t);
                        }
                    }
                }

                WriteDText(bw, DTexts, blk);
                WriteMText(bw, MTexts, blk);

                //Add to the blockdef attributes, and make sure we've stored off a list of the items needing to be added in place of the labels variables
                //This requires tracking labels in the whole heirarchy which each block being added to the blkdef attribute list so they exist in the symbollookup dictionary. 
                WriteBlockDefAttributes(bw, blk, blkdef);

                //Also save off the nested insert references
                Dictionary<BlockDefinition, List<BlockInsert>> nestedDefs = NestedReferences(blkdef);
                // After the attributes, the block record ends with its nested references, given as
                // definition IDs each followed by their inserts, and then its own top-level
                // inserts.
                bw.Write(nestedDefs.Keys.Count());
                //Write out the headers for each nested block.
                foreach (BlockDefinition nestedDef in nestedDefs.Keys)
                {
                    BinaryFileWriter.WriteInt(bw, nestedDef.ID);
                    //Write Block Instances --> This is a count, and then rotation/scale/location/layer and attributes if block insert and per instance
                    WriteBlockInstances(bw, nestedDefs[nestedDef]);
                }

                //Write Block Instances --> This is a count, and then rotation/scale/location/layer and attributes if block insert and per instance
                if (!nestedBlocks.ContainsKey(blkdef))
                {
                    WriteBlockInstances(bw, fileBlocks[blkdef]);
                }
                else
                {
                    bw.Write(0);
                }
            }
        }

        private void WriteBlockInstances(BinaryWriter bw, IList<BlockInsert> inserts)
        {

            //Write how many blocks of that type exist
            bw.Write(inserts.Count());

            foreach (BlockInsert inst in inserts)
            {
                //Write Block Location
                BinaryFileWriter.Write3D(bw, inst.Basepoint);

                //Write Orientation
                bw.Write(inst.Orientation * dtr);

                //Write Scale in all 3 Dimensions
                BinaryFileWriter.Write3D(bw, new Vector3(inst.ShapeScale, inst.ShapeScale, inst.ShapeScale));

                //Write Layer Information
                if (fileLayerDict.ContainsKey(inst.Layer))
                {
                    BinaryFileWriter.WriteRLEString(bw, fileLayerDict[inst.Layer].Name);
                }
                else
                {
                    // Inserts on layers that are not in the export are placed on layer "0".
                    BinaryFileWriter.WriteRLEString(bw, "0");
                }


                //Write Attributes
                WriteBlockInstanceAttributes(bw, inst);

                //Write Clipping Path if present
                if (inst.ClippingPath != null)
                {
                    bw.Write(inst.ClippingPath.Vertices.Length);
                    BinaryFileWriter.Write3DArray(bw, inst.ClippingPath.Vertices);
                    //Visible flag
                    BinaryFileWriter.WriteBool(bw, false);
                }
                else
                {
                    // A zero vertex count means there is no clipping path.
                    bw.Write(0);
                }
            }
        }

        //Determine the block references inside a block.
        private Dictionary<BlockDefinition, List<BlockInsert>> NestedReferences(BlockDefinition blkdef)
        {
            Dictionary<BlockDefinition, List<BlockInsert>> references = new Dictionary<BlockDefinition, List<BlockInsert>>();

            //This is the default entity for a product without a custom symbol.
            Dictionary<int, BlockDefinition> defSymbols = entMgr.SensorPatternMgr.GetProductBaseSymbols();

            //this is a list of block inserts in the definition, use that to find all the references to that block and write it to the graph and reference list. 
            foreach (BlockInsert blkins in blkdef.Symbol.OfType<BlockInsert>())
            {
                BlockDefinition refDef = blkins.BlockReference;

                //Need to replace the nested block references before adding them.
                foreach (BlockDefinition reference in references.Keys)
                {
                    if (reference.ID == refDef.ID)
                    {
                        // Within one call, definitions are matched by ID rather than by reference,
                        // so inserts of the same nested symbol share one copied definition even
                        // when they point at different definition objects.
                        refDef = reference;
                        break;
                    }
                }

                //Store off a blockdef to blankinsert dictionary to be used by the writeblocks
                if (references.ContainsKey(refDef))
                {
                    references[refDef].Add(blkins);
                }
                else
                {
                    //If we don't have the reference, make a deep copy to add to the nested dictionary, and clear the attribute collection so its totally defined clean.
                    refDef = (BlockDefinition)blkins.BlockReference.DeepCopy();
                    refDef.Attributes = new Dictionary<string, BlockAttribute>();

                    references.Add(refDef, new List<BlockInsert>() { blkins });
                }

                //Track any labels for block instances. 
                if (blkins is ProductInsert)
                {
                    //Figure out the product label so we can set the attribute on the NestedBlock
                    ProductInsert prodIns = (ProductInsert)blkins;
                    foreach (string label in prodIns.Attributes.Keys)
                    {
                        // The first insert that carries a label defines its template. Later
                        // inserts with the same label do not change it.
                        if (!refDef.Attributes.ContainsKey(label))
                        {
                            BlockAttribute newAttr = prodIns.Attributes[label].DeepCopy();
                            // The definition holds only an empty template for each label. Each
                            // insert writes its own value later through
                            // WriteBlockInstanceAttributes.
                            newAttr.Value = "";
                            // Centered labels keep the basepoint copied from the insert's
                            // attribute. Other alignments are placed on the bounds of the
                            // product's default symbol when one exists for the product ID, and
                            // otherwise on the copied definition.
                            if (newAttr.Alignment != BlockAttribute.Position.Center)
                            {
                                //Left, Right, Top, Bottom Centers of the object.
                                if(defSymbols != null && defSymbols.ContainsKey(prodIns.ProductID))
                                {
                                    newAttr.Basepoint = BlockDefinition.DetermineLabelLocationOnBounds(newAttr.Alignment, defSymbols[prodIns.ProductID]);
                                }
                                else
                                {
                                    newAttr.Basepoint = BlockDefinition.DetermineLabelLocationOnBounds(newAttr.Alignment, refDef);
                                }
                            }
                            refDef.Attributes.Add(label, newAttr);
                        }
                    }
                }
            }
            //All needed info is in the references dictionary.
            return references;
        }

        private void WriteBlockDefAttributes(BinaryWriter bw, BlockDefinition blk, BlockDefinition blkdef)
        {
            //If no attributes are defined, the block is done.
            if (blk.Attributes == null)
            {
                BinaryFileWriter.WriteInt(bw, 0);
                return;
            }

            //Write # of attributes
            BinaryFileWriter.WriteInt(bw, blk.Attributes.Count());

            //Textwrite out labels/value etc.

            foreach (String attrKey in blk.Attributes.Keys)
            {
                //Build a text items mtext is possible, but we need to figure out how to interpret linebreaks this doesn't affect dtext just mtext
                Text txt = new Text(-1, blk.Attributes[attrKey].Value);
                txt.HorizontalAlignment = blk.Attributes[attrKey].HorizontalAlignment;
                txt.VerticalAlignment = blk.Attributes[attrKey].VerticalAlignment;
                txt.Basepoint = blk.Attributes[attrKey].Basepoint;
                txt.Font = new Font("Arial", blk.Attributes[attrKey].TextHeight);


                //Use the block override color, or the layer color if the layer defines one.
                if (blk.Color != System.Drawing.Color.Empty) //Has override color
                {
                    txt.Color = blk.Color;
                }
                else if (blk.Layer != 0 && fileLayerDict.ContainsKey(blk.Layer)) //doesn't have overide color, use the layer color
                {
                    Layer actualLayer = fileLayerDict[blk.Layer];
                    if (actualLayer.ColorMode == Layer.ColorModes.ByLayer)
                        txt.Color = actualLayer.Color;
                }


                //Prepare and store a list of labels so these data structures can be written out.
                WriteDText(bw, new List<Text>() { txt }, blk, false);
                //Label
                BinaryFileWriter.WriteRLEString(bw, blk.Attributes[attrKey].Label);

                BinaryFileWriter.WriteRLEString(bw, "");

                //Visibility
                bool foundVis = false;
                // Visibility comes from the first insert, and only when that insert is a product
                // holding this key. Otherwise the attribute is written hidden.
                if(fileBlocks[blkdef].Count > 0 && fileBlocks[blkdef][0] is ProductInsert)
                {
                    //See the product for visibility information
                    ProductInsert prodIns = (ProductInsert)fileBlocks[blkdef][0];
                    if(prodIns.Attributes.ContainsKey(attrKey))
                    {
                        BinaryFileWriter.WriteInt(bw, (prodIns.Attributes[attrKey].Visible?0:1));
                        foundVis = true;
                    }
                }
                if (!foundVis)
                {
                    //Defualt to hidden
                    BinaryFileWriter.WriteInt(bw, 1);
                }

                BinaryFileWriter.WriteInt(bw, 0); //Is Relative For Mtext

                //Mtext uses alignmnet points like regular text does so for now just ignore this field with mtext.
                BinaryFileWriter.WriteInt(bw, 0); //Lines After First

                BinaryFileWriter.WriteInt(bw, 0); //Multi Alignment

            }
        }

        private void WriteBlockInstanceAttributes(BinaryWriter bw, BlockInsert blk)
        {
            if (blk is ProductInsert)
            {
                ProductInsert prodIns = (ProductInsert)blk;

                BinaryFileWriter.WriteInt(bw, prodIns.Attributes.Count());
                foreach (string label in prodIns.Attributes.Keys)
                {                    
                    BinaryFileWriter.WriteRLEString(bw, prodIns.Attributes[label].Value);
                    BinaryFileWriter.WriteRLEString(bw, prodIns.Attributes[label].Label);
                    // The visibility flag is inverted: 0 means visible.
                    BinaryFileWriter.WriteInt(bw, prodIns.Attributes[label].Visible?0:1);
                    //collapse this to one int, since 0 is visible and 1 is not.
                }
            }
            else
            {
                BinaryFileWriter.WriteInt(bw, 0);
            }
        }
        #endregion
    }
}
