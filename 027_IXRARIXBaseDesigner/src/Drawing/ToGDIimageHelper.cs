/*
 * Renders entities into a square bitmap: it wraps them in a temporary block, fits that block to
 * the image, draws it with ToGDI, and resizes the result when it was drawn enlarged.
 */
using System;
using System.Linq;
using IXRARIX.BaseDesigner.Drawing;
using System.Drawing;
using System.Drawing.Drawing2D;


namespace IXRARIX.BaseDesigner.Drawing
{
    public class ToGDIimageHelper
    {
        public static Bitmap CreateEntityImage(Entity[] ents, int size, Color c = default(Color), int rescale = 1)
        {

            // Null or empty input, or a non-positive size, yields null instead of an image.
            if (ents == null || ents.Length == 0 || size <= 0)
            {
                return null;
            }

            Bitmap entImage = new Bitmap(size * rescale, size * rescale);
            using (Graphics graphics = Graphics.FromImage(entImage))
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                // "c" is the background colour.
                graphics.Clear(c);
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                ToGDI toGDI = new ToGDI();

                var blockDef = new BlockDefinition(-1, ents);
                var bounds = blockDef.GetBounds();
                var bInsert = new BlockInsert(-1, new Vector3(), blockDef);
                // The block is moved so the bounds basepoint sits at the origin, scaled about the
                // origin, and then shifted by half the target size.
                bInsert.Move(-bounds.Basepoint);
                var scaleLen = Math.Max(bounds.Width, bounds.Length);
                // Pixels divided by DpiY: size 64, rescale 1 and 96 DPI give about 0.667, and the
                // longer bounds side is fitted to 85% of that.
                float sizeInGDIunit = size * rescale / graphics.DpiY;
                float sizePixels = sizeInGDIunit;
                var scaleFactor = (sizePixels / scaleLen) * 0.85;
                bInsert.Scale(new Vector3(), scaleFactor , scaleFactor );
                bInsert.Move(new Vector3(sizePixels / 2, sizePixels / 2, 0));
                toGDI.EntityToGraphics(graphics, bInsert, 1, size * rescale);

            }
            // An image drawn enlarged is resized to size by size before it is returned.
            if (rescale != 1)
            {
                return ScheduleDesigner.BaseScheduleDesigner.ResizeImage(entImage, size, size);
            }
            return entImage;
        }


    }

}
