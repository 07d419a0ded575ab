/*
 * Static image helpers that share no state: proportional or fixed-size thumbnails through GDI+
 * GetThumbnailImage, a PNG round trip between images and byte arrays through a MemoryStream, and a
 * resample that draws the image centered at its own aspect ratio on a white square canvas.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Drawing.Drawing2D;

namespace IXRARIX.CloudServices.Common
{
    /// <summary>
    /// Utility class for image manipulation
    /// </summary>
    public class Imaging
    {
        /// <summary>
        /// Creates a thumbnail image, set width and let height be automatic
        /// </summary>
        /// <param name="inputImage">Input image form</param>
        /// <param name="width">Thumbnail width</param>
        /// <returns>The scaled image</returns>
        public static Image CreateThumbNail(Image inputImage, int width)
        {
            int nHeight = 0;
            int nWidth = 0;
            double nRatio = 0;

            // Height over width gives the scale for the height; a 400x200 image with width 100
            // gives ratio 0.5 and a 50 pixel height.
            nRatio = (double)inputImage.Height / inputImage.Width;
            // The ratio is 0 only when the height is 0, and then the thumbnail becomes square.
            if (nRatio == 0) nRatio = 1;

            nWidth = width;

            // The result is truncated, so a very flat image can give 0; the floor of 1 keeps it
            // valid, for example a 1000x1 image at width 10 gives 0.01, which becomes 1.
            nHeight = Math.Max(1, (int)(width * nRatio));

            // GetThumbnailImage takes a null abort callback and IntPtr.Zero when those arguments
            // are not used.
            return inputImage.GetThumbnailImage(nWidth, nHeight, null, IntPtr.Zero);
        }

        /// <summary>
        /// Create Thumbnail image in the sepcified width and height
        /// </summary>
        /// <param name="inputImage"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        public static Image CreateThumbNail(Image inputImage, int width, int height)
        {
            return inputImage.GetThumbnailImage(width, height, null, IntPtr.Zero);
        }

        public static byte[] ToByteArray(Image imageIn)
        {
            MemoryStream ms = new MemoryStream();
            // The output is always PNG, whatever the source format was.
            imageIn.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
            return ms.ToArray();
        }

        public static Image ToImage(byte[] byteArrayIn)
        {
            // The stream is left open, because GDI+ may read from it for as long as the image
            // lives.
            MemoryStream ms = new MemoryStream(byteArrayIn);
            Image returnImage = Image.FromStream(ms);
            return returnImage;
        }

        public static Image ResampleImage(Image inputImage, int maxSize)
        {
            // The canvas is always maxSize by maxSize, and the caller owns the returned bitmap.
            Bitmap bm = new Bitmap(maxSize, maxSize);
            using (Graphics gc = Graphics.FromImage(bm))
            {
                gc.SmoothingMode = SmoothingMode.HighQuality;
                gc.CompositingQuality = CompositingQuality.HighQuality;
                gc.InterpolationMode = InterpolationMode.HighQualityBicubic;

                // do the calculation of the size
                Rectangle rcDest = new Rectangle(0, 0, maxSize, maxSize);
                gc.Clear(Color.White);
                using (SolidBrush brush = new SolidBrush(Color.FromArgb(255, Color.White)))
                {
                    gc.FillRectangle(brush, 0, 0, rcDest.Width, rcDest.Height);
                }

                float ar = 0;

                // For a portrait image the width is scaled down and centered horizontally, so
                // 200x400 at maxSize 100 gives width 50 and X 25. Otherwise the height is scaled
                // down, so 400x200 gives height 50 and Y 25.
                if (inputImage.Height > inputImage.Width)
                {
                    ar = ((float)inputImage.Width / inputImage.Height) * maxSize;
                    rcDest.Width = (int)ar;
                    rcDest.X = (maxSize - rcDest.Width) / 2;
                }
                else
                {
                    ar = ((float)inputImage.Height / inputImage.Width) * maxSize;
                    rcDest.Height = (int)ar;
                    rcDest.Y = (maxSize - rcDest.Height) / 2;
                }
                // The canvas is repainted white just before drawing, so any area the image leaves
                // uncovered stays white.
                gc.Clear(Color.White);
                gc.DrawImage(inputImage, rcDest);

                return bm;
            }
        }
    }
}
