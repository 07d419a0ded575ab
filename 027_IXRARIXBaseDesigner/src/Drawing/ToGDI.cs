/*
 * Renders drawing entities into a System.Drawing Graphics context as an approximation of how they
 * look. EntityToGraphics is the entry point: it stores the context, the page height and the
 * context's horizontal DPI in fields the other methods share, then either draws a plain entity
 * through EntToGraphics or expands a block insert. Expanding an insert draws its symbol entities,
 * its nested block references and its product inserts under translations and optional clip
 * regions. EntToGraphics dispatches by runtime type to one method per shape kind, and these
 * convert model inches to pixels with ToPoint, ToSize and SetTransformation, flipping Y against
 * the page height. Entities that throw or cannot be drawn are counted per type in FailedEnts,
 * which HasErrors and FailedEntityMsg report.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using System.Text;

namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// This class contains a bunch of methods to approximate the render outputs of entities in an IXRARIX Drawing.
    /// It will take entities and draw them into a graphics context.
    /// </summary>
    public class ToGDI
    {
        /// <summary>
        /// Indicates if the drawing failed to draw some entities.
        /// </summary>
        public bool HasErrors => FailedEnts.Count > 0;

        /// <summary>
        /// Sets if the line weights as defined by entity weights are scaled to match the scale of the image.
        /// </summary>
        protected bool ScaleLineWeight = true;

        /// <summary>
        /// This returns a string that describes the types of entities that were not rendered and how many of each.
        /// </summary>
        /// <returns></returns>
        public string FailedEntityMsg()
        {
            // When nothing has failed the method returns an empty string rather than the header.
            if (HasErrors)
            {
                var builder = new StringBuilder();

                builder.AppendLine("Some entities were not drawn!");
                builder.AppendLine();

                foreach (var kvp in FailedEnts)
                {
                    // Each line names the runtime type followed by how many entities of it failed,
                    // so a type that failed twice gives its name followed by (2).
                    builder.AppendLine($"{kvp.Key} ({kvp.Value})");
                }

                return builder.ToString();
            }

            return "";
        }

        /// <summary>
        /// Counts of failed entities keyed by runtime type. Only AddEntToErrorLog adds to it and
        /// nothing in this class clears it, so counts accumulate over every call on the same
        /// instance.
        /// </summary>
        private Dictionary<Type, int> FailedEnts = new Dictionary<Type, int>();

        /// <summary>
        /// Multiplier from degrees to radians, used to turn insert orientations in degrees into the
        /// radian rotation passed to EntToGraphics.
        /// </summary>
        private static double dtr = Entity.degreeToRadian; // Degrees to radians

        #region Base Conversion
        /// <summary>
        /// Set on every EntityToGraphics call and used by all drawing helpers, so an instance
        /// serves one context at a time.
        /// </summary>
        protected Graphics g; // The Graphics context that is being drawn to
        /// <summary>
        /// Taken from the context's DpiX in EntityToGraphics, not from the scale argument; at 96
        /// DPI one model inch becomes 96 pixels.
        /// </summary>
        protected float drawingScale;// The number of Pixels per inch being rendered
        /// <summary>
        /// Non-null only while a clipped block insert is being drawn. DrawProductInsert reads it to
        /// intersect product clips with the block clip, and EntityToGraphics clears it afterwards.
        /// </summary>
        private Region blockClip;// A clipping region to apply to geometry being drawn.
        /// <summary>
        /// Used to flip model Y, which points up, into GDI page Y, which points down: a point is
        /// placed at pageHeight minus its pixel height.
        /// </summary>
        protected int pageHeight; // The number of pixels abover zerro on the page.


        /// <summary>
        /// This is the main method for drawing entities.
        /// </summary>
        /// <param name="graphicsContext">The context that will be drawn to</param>
        /// <param name="ent">The entitity to render</param>
        /// <param name="scale">The scale or pixels per inch.</param>
        /// <param name="pageHeight">The height of the page in pixels</param>
        public void EntityToGraphics(Graphics graphicsContext, Entity ent, float scale, int pageHeight)
        {
            // Any exception thrown while drawing this entity is caught below. Its message is read
            // and dropped, and unlike in EntToGraphics nothing is added to FailedEnts.
            try
            {
                // The scale argument is only checked here, so that infinite, NaN or zero scales
                // and null entities draw nothing; pixel sizes come from the context DPI instead.
                if (double.IsInfinity(scale) || double.IsNaN(scale) || scale == 0 || ent == null)
                    return;

                g = graphicsContext;
                drawingScale = g.DpiX;
                this.pageHeight = pageHeight;
                // All later coordinates are in pixels; GetTextHeight switches the unit briefly and
                // then restores Pixel.
                g.PageUnit = GraphicsUnit.Pixel;

                // Block definitions are skipped; only block inserts and standalone entities
                // produce output.
                if (ent is BlockDefinition)
                {
                    // Block definitions are not drawn.
                }
                else if (ent is BlockInsert)
                {
                    var entity = ent as BlockInsert;

                    if(entity.ClippingPath != null)
                    { 
                        // The region starts empty so that the union with the path gives exactly
                        // the clip polygon.
                        var blkClip = new Region();
                        blkClip.MakeEmpty();

                        var blockClipPath = new GraphicsPath();

                        // Consecutive vertex pairs become line segments, and CloseFigure joins the
                        // last vertex back to the first.
                        for (int n = 0; n < entity.ClippingPath.Vertices.Length - 1; n++)
                        {
                            blockClipPath.AddLine(
                                ToPoint(entity.ClippingPath.Vertices[n], 1, 0),
                                ToPoint(entity.ClippingPath.Vertices[n + 1], 1, 0)
                            );
                        }

                        blockClipPath.CloseFigure();

                        blkClip.Union(blockClipPath);

                        // The clip path is built in pixels (scale 1) and then moved by the base
                        // point converted to those same pixels.
                        blkClip.Translate((float) entity.Basepoint.X * drawingScale, -(float)entity.Basepoint.Y * drawingScale);


                        // Stored in the field so that product inserts drawn later can intersect
                        // their own clips with it.
                        blockClip = blkClip;
                        g.SetClip(blockClip, CombineMode.Replace);
                    }


                    // Without a referenced symbol, only the clip is set and then removed.
                    if (entity.BlockReference != null && entity.BlockReference.Symbol != null)
                    {
                        // Product inserts are gathered here and drawn after every other symbol
                        // entity, so they end up on top.
                        var prods = new List<ProductInsert>();

                        // OrderSymbolEntities puts images first and text last, so entities drawn
                        // later paint over earlier ones.
                        foreach (Entity symEnt in OrderSymbolEntities(entity.BlockReference.Symbol))
                        {
                            // Products
                            if (symEnt is BlockInsert)
                            {
                                BlockInsert R = (BlockInsert)symEnt;
                                
                                if(symEnt is ProductInsert)
                                {
                                    var ibd = (ProductInsert)symEnt;
                                    prods.Add(ibd);
                                }
                                // Block Sub-References
                                else if(R.BlockReference != null && R.BlockReference.Symbol != null)
                                {
                                    // For a nested block, each entity of the referenced symbol is
                                    // offset first by the outer insert's base point, then by the
                                    // nested insert's base point scaled by the outer ShapeScale.
                                    foreach (Entity blkEnt1 in OrderSymbolEntities(R.BlockReference.Symbol))
                                    {
                                        g.TranslateTransform((float)entity.Basepoint.X * drawingScale, -(float)entity.Basepoint.Y * drawingScale);
                                        g.TranslateTransform((float)(R.Basepoint.X * drawingScale * entity.ShapeScale), (float)-(R.Basepoint.Y * drawingScale * entity.ShapeScale));
                                        
                                        // Colour and orientation are changed on the shared symbol
                                        // entity itself, so the original values are saved here and
                                        // restored after drawing. Without the restore, the
                                        // override would carry into every other insert of the same
                                        // symbol.
                                        double tempRotation = 0;
                                        Shape shp = null;
                                        Color tmpColor = blkEnt1.Color;

                                        // A fully transparent insert colour (alpha 0) means the
                                        // entity keeps its own colour.
                                        if(symEnt.Color.A != 0)
                                        {
                                            blkEnt1.Color = symEnt.Color;
                                        }

                                        // Text is excluded, so nested text keeps its own
                                        // orientation; other shapes take the nested insert's
                                        // orientation in place of their own.
                                        if (blkEnt1 is Shape && !(blkEnt1 is Text))
                                        {
                                            shp = (Shape)blkEnt1;
                                            tempRotation = shp.Orientation;
                                            shp.Orientation = R.Orientation;
                                        }
                                        // Scales multiply through the two levels, so an outer
                                        // ShapeScale of 2 and a nested one of 0.5 draw at 1. The
                                        // orientation is also passed in radians, which only
                                        // polylines use.
                                        EntToGraphics(blkEnt1, (float)entity.ShapeScale * (float)R.ShapeScale, R.Orientation != 0 ? R.Orientation * dtr : 0);

                                        if (shp != null)
                                        {
                                            shp.Orientation = tempRotation;
                                        }

                                        blkEnt1.Color = tmpColor;

                                        // Clears both translations so that the next entity starts
                                        // from the identity transform.
                                        g.ResetTransform();
                                    }
                                }
                            }


                            // Every symbol entity, including the block inserts handled above, is
                            // also passed to EntToGraphics, which draws only the types it
                            // dispatches on.
                            g.TranslateTransform((float)entity.Basepoint.X * drawingScale, (float) -entity.Basepoint.Y * drawingScale);
                            EntToGraphics(symEnt, (float)entity.ShapeScale);

                            g.ResetTransform();
                        }

                        // Products
                        foreach (var ibd in prods)
                        {
                            // Products are drawn after all other symbol entities, each with its
                            // own clip, wipeout, attributes and geometry.
                            DrawProductInsert(ibd, entity);
                        }
                    }

                    // Remove the clipping path
                    if (blockClip != null)
                    {
                        // Removing the clip and clearing the field keeps the clip from affecting
                        // the next entity drawn with this instance.
                        g.ResetClip();
                        blockClip = null;
                    }
                }
                else
                {
                    EntToGraphics(ent, 1);
                }
            }
            catch (Exception e)
            {
                e.Message.ToString();
            }
        }

        /// <summary>
        /// Fixes an issue with text and shapes not drawng in the right order.
        /// </summary>
        /// <param name="symbol"></param>
        /// <returns></returns>
        private List<Entity> OrderSymbolEntities(IList<Entity> symbol)
        {
            // Grouping by type fixes the paint order: images at the bottom, then the remaining
            // entities in their original order, then splines, then product inserts, and text on
            // top.
            var images = symbol.OfType<ImageFrame>().ToList();
            var text = symbol.OfType<Text>().ToList();
            var splines = symbol.OfType<Spline>().ToList();
            var prods = symbol.OfType<ProductInsert>().ToList();
            // Except uses set semantics, so an entity repeated within the remaining group appears
            // only once in the result.
            var rest = symbol.Except(images).Except(text).Except(splines).Except(prods).ToList();

            var retVal = new List<Entity>();

            retVal.AddRange(images);
            retVal.AddRange(rest);
            retVal.AddRange(splines);
            retVal.AddRange(prods);
            retVal.AddRange(text);

            return retVal;
        }

        /// <summary>
        /// Render a ProductInsert to the GDI context.
        /// </summary>
        /// <param name="prod"></param>
        /// <param name="insert"></param>
        private void DrawProductInsert(ProductInsert prod, BlockInsert insert)
        {
            // Set new block clip here.
            if (prod.ClippingPath != null)
            {
                // The product's clip polygon is built at the combined insert and product scale,
                // with the page Y flip, and then moved by the insert's base point.
                var blkClip = new Region();
                blkClip.MakeEmpty();

                var blockClipPath = new GraphicsPath();

                for (int n = 0; n < prod.ClippingPath.Vertices.Length - 1; n++)
                {
                    blockClipPath.AddLine(
                        ToPoint(prod.ClippingPath.Vertices[n], (float)insert.ShapeScale * (float)prod.ShapeScale, 0), 
                        ToPoint(prod.ClippingPath.Vertices[n+1], (float)insert.ShapeScale * (float)prod.ShapeScale, 0)
                    );
                }

                blockClipPath.CloseFigure();

                blkClip.Union(blockClipPath);

                // With an enclosing block clip, the product clip is translated first and then
                // intersected, so the product is cut to both outlines. The order matters because
                // TranslateClip moves the whole current clip.
                if (blockClip != null)
                {
                    g.SetClip(blkClip, CombineMode.Replace);
                    g.TranslateClip((float) insert.Basepoint.X * drawingScale, (float)-insert.Basepoint.Y * drawingScale);
                    g.SetClip(blockClip, CombineMode.Intersect);
                }
                else
                {
                    g.SetClip(blkClip, CombineMode.Replace);
                    g.TranslateClip((float)insert.Basepoint.X * drawingScale, (float) -insert.Basepoint.Y * drawingScale);
                }
            }
            else if (blockClip != null)
            {
                // Without its own clip the product still re-applies the block clip, because the
                // previous product's ResetClip removed it.
                g.SetClip(blockClip, CombineMode.Replace);
            }

            // The white wipeout is drawn before the attributes and geometry. It blanks whatever
            // lies beneath the product and is then covered by the product itself.
            DrawBlockWipeOut(prod, insert);

            // Attribute text is placed at the insert base point plus the product base point scaled
            // by the insert ShapeScale, the same offset used for the geometry below.
            foreach (var prodAttribute in prod.Attributes.Values)
            {
                g.TranslateTransform((float)insert.Basepoint.X * drawingScale, (float) -insert.Basepoint.Y * drawingScale);
                g.TranslateTransform((float)(prod.Basepoint.X * drawingScale * insert.ShapeScale), (float)-(prod.Basepoint.Y * drawingScale * insert.ShapeScale));
                AttributeToGraphics(prodAttribute, (float)insert.ShapeScale * (float)prod.ShapeScale, prod.Color);
                g.ResetTransform();
            }

            foreach (Entity blkEnt1 in prod.BlockReference.Symbol)
            {
                g.TranslateTransform((float)insert.Basepoint.X * drawingScale, (float)-insert.Basepoint.Y * drawingScale);
                g.TranslateTransform((float)(prod.Basepoint.X * drawingScale * insert.ShapeScale), (float)-(prod.Basepoint.Y * drawingScale * insert.ShapeScale));

                // A deep copy is drawn so that the colour and orientation overrides never touch
                // the shared symbol entity.
                var tmpEnt = blkEnt1.DeepCopy();
                if (prod.Color.A != 0)
                {
                    tmpEnt.Color = prod.Color;
                }

                // Shape orientations add the product's orientation in degrees, so a shape at 30
                // inside a product at 90 draws at 120.
                if (blkEnt1 is Shape)
                {
                    ((Shape)tmpEnt).Orientation += prod.Orientation;
                }

                // The scale is the product of the insert and product ShapeScale; the radian
                // rotation reaches polylines only.
                EntToGraphics(tmpEnt, insert.ShapeScale * prod.ShapeScale, (prod.Orientation != 0) ? prod.Orientation * dtr : 0);

                g.ResetTransform();
            }

            // Clears all clipping, including the block clip, which is why the next product
            // re-applies it.
            g.ResetClip();
        }

        private void DrawBlockWipeOut(ProductInsert bd, BlockInsert insert)
        {
            // Starts from the identity transform so that the translations below are not added to
            // any left over from earlier drawing.
            g.ResetTransform();
            // Block WipeOut
            if (bd.BlockReference != null && bd.BlockReference.Symbol != null)
            {
                // The first Rectangle or Arc in the symbol whose solid fill is fully transparent
                // serves as the wipeout outline. Shapes with a visible fill are passed over, and
                // if none is found no wipeout is drawn.
                Shape cr = null;

                foreach (Entity e in bd.BlockReference.Symbol)
                {
                    if (e is Rectangle)
                    {
                        Rectangle r = (Rectangle)e;
                        if (r.Fill.Solid.A != 0)
                            continue;


                        // A copy is recoloured, so the symbol's own rectangle or arc keeps its
                        // settings.
                        cr = (Rectangle)(r.DeepCopy());
                        break;
                    }
                    else if (e is Arc)
                    {
                        Arc a = (Arc)e;
                        if (a.Fill.Solid.A != 0)
                            continue;

                        cr = (Arc)a.DeepCopy();
                        break;
                    }
                }
                if (cr != null)
                {
                    // A white outline and white solid fill make the shape cover what was drawn
                    // earlier inside its outline. RectangleToGraphics and ArcToGraphics fill with
                    // the pen colour, which is white here.
                    cr.Color = Color.White;
                    cr.Fill.hasFill = true;
                    cr.Fill.Solid = Color.White;

                    g.TranslateTransform((float)insert.Basepoint.X * drawingScale, (float)-insert.Basepoint.Y * drawingScale);
                    g.TranslateTransform((float)(bd.Basepoint.X * drawingScale * insert.ShapeScale), (float)-(bd.Basepoint.Y * drawingScale * insert.ShapeScale));
                    // Rotating the copy by the product orientation about new Vector3() turns the
                    // outline to match the product before it is drawn.
                    cr.Rotate(new Vector3(), bd.Orientation);
                    EntToGraphics(cr, (float)bd.ShapeScale * (float)insert.ShapeScale, (cr.Orientation != 0) ? cr.Orientation * dtr : 0);

                    g.ResetTransform();
                }
            }
        }

        /// <summary>
        /// Has no body, so calling it draws nothing.
        /// </summary>
        protected void BlockDefToGraphics(BlockDefinition ent, double blockScale)
        {

        }

        protected void PolyLineToGraphics(Polyline ent, double blockScale, double rotation = 0)
        {
            // Each vertex is converted to a page point with the block scale and the radian
            // rotation, which turns it about the model origin before the Y flip.
            int c = 0;

            var pts = new PointF[ent.Vertices.Length];
          
            foreach (Vector3 v in ent.Vertices)
            {
                pts[c] = ToPoint(new Vector3(v.X, v.Y, v.Z), blockScale, rotation);

                c++;
            }

            // A fully transparent entity colour falls back to black; the width comes from
            // lineScale.
            Pen pl = new Pen(ent.Color.A == 0 ? Color.Black : ent.Color, lineScale(blockScale, ent.Style.Thickness));

            // Square caps on lines heavier than 1 extend each end past its endpoint by half the
            // pen width.
            if (ent.Style.Thickness > 1)
            {
                pl.SetLineCap(System.Drawing.Drawing2D.LineCap.Square, System.Drawing.Drawing2D.LineCap.Square, DashCap.Flat);
            }

            pl.DashStyle = ToDashPattern(ent.Style.Style);
            // No transform is reset here, so the caller's translation stays in force until the
            // caller clears it.
            g.DrawLines(pl, pts);

            pl.Dispose();

        }

        private float lineScale(double blockScale, int thickness)
        {
            // A thickness of 1 or less always gives a one-pixel pen.
            if (thickness > 1)
            {
                // Pixels per point, treating thickness as points; at 96 DPI this is 96/72, about
                // 1.33.
                float baseLineWeight = g.DpiX / 72f;

                if (ScaleLineWeight)
                {
                    // Only block scales below 0.99 shrink the line, and larger scales never
                    // thicken it. At 96 DPI, thickness 3 and scale 0.5 give 1.33 × 0.5 × 3 = 2
                    // pixels, while scale 2 still gives 4 pixels.
                    if (blockScale < 0.99)
                    {
                        return baseLineWeight * (float)blockScale * thickness;
                    }
                    else
                    {
                        return baseLineWeight * thickness;
                    }
                }
                else
                {
                    return baseLineWeight * thickness;
                }
            }
            return 1;
        }

        protected void SplineToGraphics(Spline ent, double blockScale)
        {
            // CombinedKnotsCps holds four points per cubic Bezier segment: the start, two control
            // points and the end.
            var pts = new PointF[ent.CombinedKnotsCps.Length];
            int c = 0;

            foreach (Vector3 v in ent.CombinedKnotsCps)
            {
                pts[c] = ToPoint(new Vector3(v.X, v.Y, v.Z), blockScale, 0);
                c++;
            }

            Pen pl = new Pen(ent.Color, lineScale(blockScale, ent.Style.Thickness));
            pl.DashStyle = ToDashPattern(ent.Style.Style);

            // The arrowhead size follows the scaled thickness, with a floor of 1.5; thickness 2 at
            // scale 1 gives a filled cap 4 wide and 6 high.
            float lineThickness = (float)Math.Max(blockScale * ent.Style.Thickness, 1.5);
            AdjustableArrowCap lineCap = new AdjustableArrowCap(2 * lineThickness, 3 * lineThickness, true)
            {
                BaseCap = System.Drawing.Drawing2D.LineCap.Round,
                StrokeJoin = LineJoin.Bevel
            };
            if (ent.StartCap.Style == LineCap.CapStyle.Arrow)
            {
                pl.CustomStartCap = lineCap;
            }
            if (ent.EndCap.Style == LineCap.CapStyle.Arrow)
            {
                pl.CustomEndCap = lineCap;
            }

            // Without breaks, each group of four points is drawn as one Bezier, so the point count
            // must be a multiple of four. Otherwise the last group throws, and EntToGraphics
            // catches the exception and logs the spline.
            if (ent.Breaks == null || ent.Breaks.Count == 0)
            {
                for (int i = 0; i < pts.Length; i += 4)
                {
                    g.DrawBezier(pl, pts[i], pts[i + 1], pts[i + 2], pts[i + 3]);
                }
            }
            else
            {
                // With breaks, the curve is sampled into polylines that leave gaps at each break,
                // and these are drawn as line strips.
                foreach (var polyline in ParametricSpline(ent.CombinedKnotsCps, ent.Breaks))
                {
                    var o = new PointF[polyline.Length];
                    int j = 0;

                    foreach (Vector3 v in polyline)
                    {
                        o[j] = ToPoint(v, blockScale);
                        j++;
                    }

                    // A single point cannot form a line, so shorter runs are skipped.
                    if (o.Length > 1)
                    {
                        g.DrawLines(pl, o);
                    }
                }
            }
            // Also resets the caller's translation.
            g.ResetTransform();
            pl.Dispose();
        }
        protected List<Vector3[]> ParametricSpline(Vector3[] knotsAndCps, List<LineBreak> breaks)
        {
            var distances = new List<int>();

            // Each break becomes two positions, its start and end, in hundredths of a segment and
            // centred on Segment + Time. Segment 1, Time 0.5 and Width 0.2 give 140 and 160.
            if (breaks != null)
            {
                foreach (var pnt in breaks)
                {
                    var p1 = (int)((pnt.Segment + pnt.Time) * 100.0 - pnt.Width * 100.0 / 2.0);
                    var p2 = (int)((pnt.Segment + pnt.Time) * 100.0 + pnt.Width * 100.0 / 2.0);

                    distances.Add(p1);
                    distances.Add(p2);
                }
            }

            var retVal = new List<Vector3[]>();
            var pl = new List<Vector3>();
            // isTrue marks whether samples are currently kept. It flips at each break position, so
            // the curve is off between a break's two positions.
            var isTrue = true;
            var breakIndex = 0;

            // Input whose length is not a multiple of four yields an empty list.
            if (knotsAndCps.Length % 4 == 0)
            {

                var n = 0;
                for (var j = 0; j < knotsAndCps.Length; j += 4)
                {
                    // Each segment is sampled in steps of 0.01 from 0 up to but not including 1.
                    // The value n + i, in hundredths, is the global position compared with the
                    // break list.
                    for (var i = 0.0; i < 1.0; i += 0.01)
                    {
                        // Only the next unmatched position is checked, and only exact equality
                        // advances it. Breaks must therefore be listed in ascending order, and a
                        // position that is never reached holds back every later one.
                        if (breakIndex < distances.Count && distances[breakIndex] == (int)((n + i) * 100.0))
                        {
                            isTrue = !isTrue;
                            // Entering a gap closes the current run; leaving a gap resumes adding
                            // points to the new empty list.
                            if(!isTrue)
                            {
                                if(pl.Count > 0)
                                { 
                                    retVal.Add(pl.ToArray());
                                }

                                pl = new List<Vector3>();
                            }

                            breakIndex++;
                        }
                        if (isTrue)
                        {
                            // Cubic Bernstein form: the four points are weighted by (1-t)^3,
                            // 3(1-t)^2 t, 3(1-t)t^2 and t^3. At t = 0.5 the weights are 0.125,
                            // 0.375, 0.375 and 0.125.
                            var x = (1 - i) * (1 - i) * (1 - i) * knotsAndCps[j].X +
                                3.0 * (1 - i) * (1 - i) * i * knotsAndCps[j + 1].X +
                                3.0 * (1 - i) * i * i * knotsAndCps[j + 2].X +
                                i * i * i * knotsAndCps[j + 3].X;

                            var y = (1 - i) * (1 - i) * (1 - i) * knotsAndCps[j].Y +
                                3.0 * (1 - i) * (1 - i) * i * knotsAndCps[j + 1].Y +
                                3.0 * (1 - i) * i * i * knotsAndCps[j + 2].Y +
                                i * i * i * knotsAndCps[j + 3].Y;

                            // Z is dropped, so the output is planar.
                            pl.Add(new Vector3(x, y, 0));
                        }
                    }

                    n++;

                    if (pl.Count > 0)
                    {
                        retVal.Add(pl.ToArray());
                    }
                }
            }

            return retVal;
        }

        protected void RectangleToGraphics(Rectangle ent, double blockScale)
        {
            // SetTransformation moves the origin to the scaled base point and applies the shape's
            // own scale and rotation, so the rectangle is drawn centred on the origin.
            SetTransformation(ent, blockScale);

            Pen pl = new Pen(ent.Color, lineScale(blockScale, ent.Style.Thickness));

            // A transparent colour falls back to a black pen whose width is the raw thickness, not
            // passed through lineScale.
            if (pl.Color.A == 0)
            {
                pl = new Pen(Color.Black, (float)ent.Style.Thickness);
            }

            var p = ToPoint(ent.Basepoint, blockScale); ;
            // Width and Length become whole pixels: 2 by 1 inches at 96 DPI and scale 1 give 192
            // by 96, so r1 spans (-96, -48) to (96, 48).
            var s = ToSize(ent.Width, ent.Length, blockScale);

            
            var r1 = new System.Drawing.Rectangle((int)-(s.Width / 2f), (int)-s.Height / 2, (int)s.Width, (int)s.Height);

            // A filled rectangle is painted in the pen colour with no outline. Fill.Solid only
            // decides whether any fill is drawn, and a filled rectangle with a transparent Solid
            // draws nothing.
            if (ent.Fill.hasFill)
            {
                if(ent.Fill.Solid.A > 0)
                {
                    var fillColor = new SolidBrush(pl.Color);
                    g.FillRectangle(fillColor, r1);
                    fillColor.Dispose();
                }
            }
            else
            {
                g.DrawRectangle(pl, r1);
            }
            g.ResetTransform();

            pl.Dispose();
        }

        protected void ArcToGraphics(Arc ent, double blockScale)
        {
            // As with rectangles, the arc is drawn centred on the origin set by SetTransformation,
            // inside a bounding square one diameter wide in pixels.
            SetTransformation(ent, blockScale);

            var pl = new Pen(ent.Color, lineScale(blockScale, ent.Style.Thickness));
            var p = ToPoint(ent.Basepoint, blockScale);
            var s = ToSize(ent.Radius * 2f, ent.Radius * 2f, blockScale);

            var r1 = new System.Drawing.Rectangle((int)-(s.Width / 2f), (int)-s.Height / 2, (int)s.Width, (int)s.Height);

            // A radius that truncates to zero pixels draws nothing.
            if (s.Width > 0 && s.Height > 0)
            {

                // Fill the arc/circle.
                if(ent.Fill.hasFill && ent.Fill.Solid.A > 0)
                {
                    var fillColor = new SolidBrush(pl.Color);
                    g.FillEllipse(fillColor, r1);
                    fillColor.Dispose();
                }

                // Angles are negated because model angles run counterclockwise with Y up, while
                // GDI+ sweeps clockwise with Y down. When the end angle is not greater than the
                // start, the sweep wraps through 0: start 300 and end 60 give a sweep of -(360 -
                // 300 + 60) = -120 degrees.
                if (ent.StartAngle < ent.EndAngle)
                {
                    g.DrawArc(pl, r1, (float)-ent.StartAngle, (float)-(ent.EndAngle - ent.StartAngle));
                }
                else
                {
                    g.DrawArc(pl, r1, (float)-ent.StartAngle, (float)-(360 - ent.StartAngle + ent.EndAngle));
                }
            }

            g.ResetTransform();

            pl.Dispose();
        }

        /// <summary>
        /// Draws the image file of an image frame, faded if requested.
        /// </summary>
        /// <param name="ent"></param>
        /// <param name="blockScale"></param>
        protected void ImageFrameToGraphics(ImageFrame ent, double blockScale)
        {
            // Frames whose file name is blank or names no file on disk are skipped without being
            // logged.
            if(!String.IsNullOrWhiteSpace(ent.Filename) && System.IO.File.Exists(ent.Filename))
            { 
                SetTransformation(ent, blockScale);

                var pl = new Pen(ent.Color, (float)ent.Style.Thickness);
                var p = ToPoint(ent.Basepoint, blockScale);
                var s = ToSize(ent.Width, ent.Length, blockScale);

                var r1 = new System.Drawing.Rectangle((int)-(s.Width / 2f), (int)-s.Height / 2, (int)s.Width, (int)s.Height);
                // The image is loaded from disk on every draw and disposed at the end.
                var img1 = Image.FromFile(ent.Filename);

                // Fade scales the image alpha by 1 - Fade through the colour matrix, so Fade 0.25
                // draws at 75 percent opacity.
                if (ent.Fade > 0)
                {
                    var imageAttributes2 = new ImageAttributes();
                    var colorMatrix2 = new ColorMatrix(new[] {
                                new float[] {1,  0,  0,  0, 0}, // RGBA
                                new float[] {0,  1,  0,  0, 0}, // RGBA
                                new float[] {0,  0,  1,  0, 0}, // RGBA
                                new float[] {0,  0,  0,  (float)(1 - ent.Fade),  0}, // RGBA
                                new float[] {0,  0,  0,  0,  1}, // RGBA
                            });
                    imageAttributes2.SetColorMatrix(colorMatrix2, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);

                    g.DrawImage(img1, r1, 0, 0, img1.Width, img1.Height, GraphicsUnit.Pixel, imageAttributes2);
                }
                else
                {
                    g.DrawImage(img1, r1);
                }
                g.ResetTransform();

                img1.Dispose();
                pl.Dispose();
            }
        }

        #endregion // Base methods

        #region Utility Methods

        /// <summary>
        /// Converts a Vector3 point to a Point on the page.
        /// </summary>
        /// <param name="basePoint">Vector3 point</param>
        /// <param name="scale">The scale to apply.</param>
        /// <param name="rotation">The rotation to apply in radians.</param>
        /// <returns>A Point represenation of the Vector3 input.</returns>
        protected PointF ToPoint(Vector3 basePoint, double scale, double rotation = 0)
        {
            // Rotations within 0.001 radians of zero skip the trigonometry.
            if(rotation < 0.001 && rotation > -0.001)
            { 
                // Model inches become pixels through the DPI and scale, and Y is flipped against
                // pageHeight; (1, 2) at 96 DPI and scale 1 gives (96, pageHeight - 192).
                var x = (float)(basePoint.X * drawingScale * scale);
                var y = (float)(basePoint.Y * drawingScale * scale);

                return new PointF(x, pageHeight - y);
            }
            else
            {
                // A counterclockwise rotation in model space, applied before the flip: (1, 0)
                // rotated by pi/2 at 96 DPI becomes (0, 96) and then (0, pageHeight - 96).
                var x = (float)(basePoint.X * drawingScale * scale * Math.Cos(-rotation) + basePoint.Y * drawingScale * scale * Math.Sin(-rotation));
                var y = (float)((-basePoint.X * drawingScale * scale) * Math.Sin(-rotation) + basePoint.Y * drawingScale * scale * Math.Cos(-rotation));

                return new PointF(x, pageHeight - y); ;
            }
        }

        /// <summary>
        /// Converts a Faux measurement of width and height to a pixel based equivalent.
        /// The scale is used to apply a scaling factor. Used with inserted blocks
        /// </summary>
        /// <param name="w">The Width of the size in inches</param>
        /// <param name="h">The Length of the size in inches</param>
        /// <param name="scale">A value to scale the size by.</param>
        /// <returns>A System.Drawing.Size value</returns>
        protected SizeF ToSize(double w, double h, double scale)
        {
            // The int casts truncate to whole pixels: 1.5 inches at 96 DPI and scale 0.7 give
            // 100.8, which is stored as 100.
            int x = (int)(w * drawingScale * scale);
            int y = (int)(h * drawingScale * scale);

            return new SizeF(x, y);
        }

        /// <summary>
        /// Converts from an enumerated style to the approriate (system)DashStyle
        /// </summary>
        /// <param name="dash">An enumerated representaion of a dash pattern
        /// one of:
        ///     Solid,
        ///     Dashed,
        ///     DashDot
        /// </param>
        /// <returns></returns>
        protected DashStyle ToDashPattern(LineStyle.openGLStyles dash)
        {
            // Any style other than DASHDOT or DASHED draws solid.
            if (dash == LineStyle.openGLStyles.DASHDOT)
            { // dash-dot
                return DashStyle.DashDot;
            }
            else if (dash == LineStyle.openGLStyles.DASHED)
            { // dash
                return DashStyle.Dash;
            }
            else
            { // solid
                return DashStyle.Solid;
            }
        }

        /// <summary>
        /// Sets the optimal position/rotation of a shape so that rendering can take place.
        /// The scale from smaller to larger block inserts needs trig to keep a collection of blocks
        /// together.
        /// </summary>
        /// <param name="ent">The shape to set the transformation</param>
        /// <param name="blockScale">The scale of the block insert</param>
        protected void SetTransformation(Shape ent, double blockScale = 1)
        {
            // GDI+ prepends each call, so points are rotated first, then scaled by ShapeScale,
            // then moved to the base point. The base point uses blockScale, while the shape's own
            // size already includes it through ToSize.
            g.TranslateTransform((float)ent.Basepoint.X * drawingScale * (float)blockScale, pageHeight - (float)ent.Basepoint.Y * drawingScale * (float)blockScale);
            g.ScaleTransform((float)ent.ShapeScale, (float)ent.ShapeScale);
            // Negated so that a positive orientation in degrees turns counterclockwise on the
            // page, whose Y axis points down.
            g.RotateTransform(-(float)ent.Orientation);
        }

        /// <summary>
        /// Used when rendering attributes (which support wipeout)
        /// </summary>
        /// <param name="att"></param>
        /// <param name="blockScale"></param>
        private void AttributeToGraphics(BlockAttribute att, double blockScale, Color blkColor)
        {
            // Hidden attributes draw nothing.
            if (att.Visible)
            {
                // A temporary Text copies the attribute's value, height, wipeout, alignment, base
                // point and orientation so that TextToGraphics can draw it.
                var fakeText = new Text(-1);
                fakeText.Content = att.Value;
                fakeText.IsScreenLocked = false;
                fakeText.Font = new Font(FontFamily.GenericSansSerif, att.TextHeight);
                fakeText.HasWipeout = att.Wipeout;
                fakeText.HorizontalAlignment = att.HorizontalAlignment;
                fakeText.VerticalAlignment = att.VerticalAlignment;
                fakeText.Basepoint = att.Basepoint;
                fakeText.Orientation = att.Orientation;

                TextToGraphics(fakeText, blockScale);
            }
        }

        protected void TextToGraphics(Text ent, double blockScale)
        {
            SetTransformation(ent, blockScale);

            var pl = new Pen(ent.Color, (float)ent.Style.Thickness);
            var lColor = new SolidBrush(ent.Color);
            var wColor = Brushes.White;

            var drawFormat = new StringFormat();

            // Horizontal alignment maps onto the StringFormat alignment; any other value keeps the
            // default Near.
            if (ent.HorizontalAlignment == Text.HAlign.Left)
            {
                drawFormat.Alignment = StringAlignment.Near;
            }
            else if (ent.HorizontalAlignment == Text.HAlign.Right)
            {
                drawFormat.Alignment = StringAlignment.Far;
            }
            else if (ent.HorizontalAlignment == Text.HAlign.Center)
            {
                drawFormat.Alignment = StringAlignment.Center;
            }

            // A font size at or below 0.001 cannot be drawn and is logged as failed instead.
            if (ent.Font.Size > 0.001)
            {
                var textWidth = GetTextHeight(ent.Font);

                // GetTextHeight gives the em size per capital-M height, so this font makes a
                // capital M about Font.Size inches tall. The factor 72 converts inches to the
                // points Font expects, and then blockScale applies.
                Font font = new Font(ent.Font.FontFamily, ent.Font.Size * textWidth * 72 * (float)blockScale, ent.Font.Style);

                // Measured with the entity width in pixels as the layout width, so the height
                // includes any wrapped lines.
                var measure = g.MeasureString(ent.Content, font, (int)(ent.Width * drawingScale * blockScale));

                // By default the text box is centred vertically on the origin. Bottom puts the
                // box's bottom 1/32 of its height below the origin, and Top hangs the whole box
                // below it.
                var y = -measure.Height / 2f;
                float x = 0;

                if (ent.VerticalAlignment == Text.VAlign.Bottom)
                {
                    y = -measure.Height + 0.03125f * measure.Height;
                }
                else if (ent.VerticalAlignment == Text.VAlign.Top)
                {
                    y = 0;
                }

                // With a set width, the text is laid out in a box of that width, shifted left by
                // all of it for Right or half of it for Center, and any wipeout fills that same
                // box.
                if (ent.Width > 0)
                {
                    if (ent.HorizontalAlignment == Text.HAlign.Right)
                    {
                        x = (float)-(ent.Width * drawingScale * blockScale);
                    }
                    else if (ent.HorizontalAlignment == Text.HAlign.Center)
                    {
                        x = (float)-(ent.Width * drawingScale * blockScale) / 2;
                    }

                    var wipeoutRect = new System.Drawing.Rectangle((int)x, (int)y, (int)(ent.Width * drawingScale * blockScale), (int)measure.Height);

                    if (ent.HasWipeout)
                    {
                        g.FillRectangle(wColor, wipeoutRect);
                    }

                    g.DrawString(ent.Content, font, lColor, wipeoutRect, drawFormat);
                }
                else
                {
                    // Without a width, the text is drawn at the origin and StringFormat aligns it.
                    // The wipeout box is shifted by the measured width in the same way so that it
                    // sits under the text.
                    if (ent.HasWipeout)
                    {
                        if (measure.Width > 0 && measure.Height > 0)
                        {
                            if (ent.HorizontalAlignment == Text.HAlign.Right)
                            {
                                x = -measure.Width;
                            }
                            else if (ent.HorizontalAlignment == Text.HAlign.Center)
                            {
                                x = -measure.Width / 2;
                            }

                            g.FillRectangle(wColor, new System.Drawing.Rectangle((int)x, (int)y, (int)measure.Width, (int)measure.Height));
                        }
                    }
                    g.DrawString(ent.Content, font, lColor, 0, y, drawFormat);
                }
            }
            else
            {
                AddEntToErrorLog(ent);
            }

            // Resets the translation set by SetTransformation.
            pl.Dispose();
            lColor.Dispose();
            g.ResetTransform();
        }

        /// <summary>
        /// Returns a rectangle based on the visual bounds of some text.
        /// </summary>
        /// <param name="ent"></param>
        /// <param name="blockScale"></param>
        /// <returns></returns>
        public static Rectangle MeasureString(Text ent, double blockScale = 1.0)
        {
            // A font size at or below 0.001 returns a Rectangle built only from -1.
            if(ent.Font.Size > 0.001)
            { 
                // The 1 by 1 bitmap only supplies a Graphics to measure with; nothing is drawn.
                using (Bitmap tmpImg = new Bitmap(1, 1))
                {
                    using (Graphics g1 = Graphics.FromImage(tmpImg))
                    {
                        SizeF s1;

                        if (ent.Width > 0)
                        {
                            using (Font f1 = new Font(ent.Font.FontFamily, 48))
                            {
                                StringFormat tempDrawFormat = new StringFormat();
                                GraphicsPath tempGp = new GraphicsPath();

                                StringFormat sFormat1 = new StringFormat();


                                // The path bounds of a capital M at 48 points, in pixels, give the
                                // cap height of the reference font.
                                tempGp.AddString("M", ent.Font.FontFamily, (int)ent.Font.Style, g1.DpiY * 48 / 72, new PointF(), sFormat1);
                                RectangleF textSize1 = tempGp.GetBounds();

                                var measure1 = g1.MeasureString("M", f1);
                                // fontScale1 is the line height in model units when a capital M is
                                // Font.Size tall, and rowHeight converts model units into
                                // reference-font pixels.
                                float fontScale1 = ent.Font.Size * measure1.Height / textSize1.Height;
                                double rowHeight = f1.Height / fontScale1;

                                var ms1 = g1.MeasureString(ent.Content, f1);

                                // The text is wrapped to the entity width converted into reference
                                // pixels, with room for 100 lines. The row count is the wrapped
                                // height divided by one line height, truncated.
                                SizeF mp = new SizeF((float)(ent.Width * rowHeight), 100 * f1.Height);
                                ms1 = g1.MeasureString(ent.Content, f1, mp);

                                var nRows = (int)(ms1.Height / f1.Height);

                                // Width and height are converted back into model units.
                                s1 = new SizeF(ms1.Width / (float)rowHeight, nRows * fontScale1);


                                sFormat1.Dispose();
                                tempDrawFormat.Dispose();
                            }
                        }
                        else
                        {
                            s1 = g1.MeasureString(ent.Content, ent.Font);
                        }


                        var x = ent.Basepoint.X;
                        var y = ent.Basepoint.Y;

                        // The base point is moved to the centre of the box. Left alignment puts
                        // the centre half a width to the right and Right half a width to the left;
                        // Top moves it down half a height and Bottom up, in Y-up model space.
                        if (ent.HorizontalAlignment == Text.HAlign.Left)
                        {
                            x += (s1.Width / 2);
                        }
                        else if (ent.HorizontalAlignment == Text.HAlign.Right)
                        {
                            x -= (s1.Width / 2);
                        }

                        if (ent.VerticalAlignment == Text.VAlign.Top)
                        {
                            y -= (s1.Height / 2);
                        }
                        else if (ent.VerticalAlignment == Text.VAlign.Bottom)
                        {
                            y += (s1.Height / 2);
                        }

                        var width = s1.Width;
                        var height = s1.Height;

                        // The result is a Rectangle entity centred on that point, not a
                        // System.Drawing rectangle.
                        return new Rectangle(-1, new Vector3(x, y, ent.Basepoint.Z), width, height);
                    }
                }
            }
            else
            {
                return new Rectangle(-1);
            }
        }

        /// <summary>
        /// Returns the ratio of a font's size to the height of its rendered capital "M".
        /// </summary>
        /// <param name="afont"></param>
        /// <returns></returns>
        private float GetTextHeight(Font afont)
        {
            GraphicsPath tempGp = new GraphicsPath();
            System.Drawing.Point sp1 = new System.Drawing.Point(0, 0);
            StringFormat sFormat1 = new StringFormat();

            // The page unit is switched temporarily and restored to Pixel, the unit
            // EntityToGraphics set.
            g.PageUnit = GraphicsUnit.Inch;
            Font f1 = new Font(afont.FontFamily, afont.Size, afont.Style, GraphicsUnit.Inch);
            // Adds a capital M at em size afont.Size so that its path bounds can be measured.
            tempGp.AddString("M", afont.FontFamily, (int)afont.Style, afont.Size, sp1, sFormat1);
            RectangleF textSize1 = tempGp.GetBounds();

            // The ratio of em size to the height of the M: if the M is 0.7 of the em, the ratio is
            // about 1.43.
            var fontScale1 = afont.Size / textSize1.Height;
            g.PageUnit = GraphicsUnit.Pixel;

            return Math.Min(float.MaxValue, fontScale1);
        }

        protected void EntToGraphics(Entity ent, double blockScale, double rotation = 0)
        {
            // Dispatches on runtime type; an entity matching none of the branches is ignored
            // without being logged.
            if (ent != null)
            {
                try
                {
                    if (ent is Polyline)
                    {
                        // Only polylines receive the rotation argument; the other shapes rotate
                        // through their Orientation in SetTransformation.
                        PolyLineToGraphics((Polyline)ent, blockScale, rotation); 
                    }
                    else if (ent is Text)
                    {
                        TextToGraphics((Text)ent, blockScale);
                    }
                    else if (ent is ImageFrame)
                    {
                        ImageFrameToGraphics((ImageFrame)ent, blockScale);
                    }
                    else if (ent is Rectangle)
                    {
                        RectangleToGraphics((Rectangle)ent, blockScale);
                    }
                    else if (ent is Arc)
                    {
                        ArcToGraphics((Arc)ent, blockScale);
                    }
                    else if (ent is Spline)
                    {
                        SplineToGraphics((Spline)ent, blockScale);
                    }
                }
                catch
                {
                    // Any exception from a drawing method is recorded under the entity's type so
                    // that FailedEntityMsg can report it, and drawing of other entities continues.
                    AddEntToErrorLog(ent);
                }
            }
        }

        /// <summary>
        /// Adds the failed entity to the error log for debugging.
        /// </summary>
        /// <param name="ent"></param>
        private void AddEntToErrorLog(Entity ent)
        {
            // Counts failures per runtime type, starting at 1 for a type not yet seen.
            if (FailedEnts.ContainsKey(ent.GetType()))
            {
                FailedEnts[ent.GetType()] += 1;
            }
            else
            {
                FailedEnts[ent.GetType()] = 1;
            }
        }

        #endregion
    }
}
