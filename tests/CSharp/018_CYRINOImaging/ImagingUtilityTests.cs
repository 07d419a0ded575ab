/*
 * Checks ImagingUtility's loading, thumbnails, resizing, rotation, saving, reflection and badge
 * drawing on small bitmaps from TestFiles. Most checks read single pixels whose expected colour
 * follows from where the operation moves them.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using CYRINO.Imaging;
using Xunit;

namespace CYRINO.Tests.Imaging
{
    public class ImagingUtilityTests
    {
        private readonly string dir = TestFiles.Dir();

        [Fact]
        public void LoadKeepsNoHoldOnTheFile()
        {
            string png = TestFiles.Png(dir, 30, 20, Color.Green);
            var ip = new ImagingUtility(png);
            // On Windows this delete succeeds only if loading left no open handle, and the image
            // must still be readable afterwards.
            File.Delete(png);
            Assert.True(ip.HasImage);
            Assert.Equal(30, ip.Width);
            Assert.Equal(png, ip.ImageFileName);
            Assert.True(TestFiles.Near(Color.Green, ((Bitmap)ip.m_inputImage).GetPixel(10, 10)));
        }

        [Fact]
        public void ThumbnailFitsTheBoxKeepingTheAspect()
        {
            var ip = new ImagingUtility(TestFiles.Solid(200, 100, Color.Red));
            Assert.Equal(new Size(50, 25), ip.CreateThumbNail(50, 50).Size);
            // A 200×100 image fits a 50×50 box as 50×25; the single size of 20 lands on the
            // 100-pixel side, so 200 scales to 40.
            Assert.Equal(new Size(40, 20), ImagingUtility.CreateThumbNail(ip.m_inputImage, 20).Size);
        }

        [Fact]
        public void ThumbnailByFileNameReadsAFileOpenElsewhere()
        {
            string png = TestFiles.Png(dir, 40, 20, Color.Green);
            // The other stream allows only read sharing, so the thumbnail must come from a
            // read-only open that tolerates the existing reader.
            using (new FileStream(png, FileMode.Open, FileAccess.Read, FileShare.Read))
                Assert.Equal(new Size(20, 10), new ImagingUtility().CreateThumbNail(png, 20, 20).Size);
        }

        [Fact]
        public void ResizeStretchesAndReplacesTheImage()
        {
            var ip = new ImagingUtility(TestFiles.Solid(200, 100, Color.Red));
            ip.Resize(10, 20);
            // Resize(10, 20) gives an image 20 wide and 10 high, so the first argument is the
            // height.
            Assert.Equal(new Size(20, 10), ip.m_inputImage.Size);
        }

        [Fact]
        public void RotationsTurnClockwiseAndOverwriteKeepsTheFormat()
        {
            var img = TestFiles.Solid(2, 1, Color.White);
            img.SetPixel(0, 0, Color.Red);
            // Turning the 2×1 image clockwise leaves the old top-left pixel at (0,0) of the 1×2
            // result; counter-clockwise would have put it at (0,1).
            var right = (Bitmap)ImagingUtility.RotateImage(img, true);
            Assert.Equal(Color.Red.ToArgb(), right.GetPixel(0, 0).ToArgb());
            var half = (Bitmap)ImagingUtility.RotateImage90Increment(img, 180);
            Assert.Equal(Color.Red.ToArgb(), half.GetPixel(1, 0).ToArgb());

            string png = Path.Combine(dir, "r.png");
            img.Save(png, ImageFormat.Png);
            ImagingUtility.RotateAndOverwrite(png, 270);
            using (var back = new Bitmap(png))
            {
                Assert.Equal(ImageFormat.Png, back.RawFormat);
                // At 270° the red pixel ends at (0,1), and the file is written back as PNG.
                Assert.Equal(Color.Red.ToArgb(), back.GetPixel(0, 1).ToArgb());
            }
        }

        [Fact]
        public void SavesWriteBmpPngAndTheBytesGiven()
        {
            var img = TestFiles.Solid(4, 4, Color.Blue);
            string bmp = Path.Combine(dir, "a.bmp"), png = Path.Combine(dir, "B.png"), jpg = Path.Combine(dir, "c.jpg");
            ImagingUtility.SaveImageAsBMP(bmp, img);
            // Saving replaces the .tmp extension with .png and returns the new path.
            Assert.Equal(png, new ImagingUtility(img).SaveImageAsPNG(Path.Combine(dir, "B.tmp")));
            // The JPG writer is fed PNG bytes, and only the file's existence is checked.
            ImagingUtility.SaveImageAsJPG(jpg, File.ReadAllBytes(png));
            using (var b = new Bitmap(bmp)) Assert.Equal(ImageFormat.Bmp, b.RawFormat);
            using (var p = new Bitmap(png)) Assert.Equal(Color.Blue.ToArgb(), p.GetPixel(2, 2).ToArgb());
            Assert.True(File.Exists(jpg));
        }

        [Fact]
        public void ReflectionAddsAFadingMirrorBand()
        {
            var input = TestFiles.Solid(10, 200, Color.Red);
            input.SetResolution(96, 96); // as a loaded image has; Mono's new bitmaps have none
            var r = (Bitmap)new ImagingUtility().DrawReflection(input, Color.White, 51);
            // The 200-row image gains a 40-row band below it.
            Assert.Equal(240, r.Height);
            Assert.Equal(Color.Red.ToArgb(), r.GetPixel(5, 100).ToArgb());
            Color top = r.GetPixel(5, 201), bottom = r.GetPixel(5, 239);
            // Green rises down the band, so the mirror fades toward the white background and is
            // nearly white by the last row.
            Assert.True(top.G < bottom.G && bottom.G > 230);
        }

        [Fact]
        public void BadgeIsDrawnInTheLowerRightCorner()
        {
            var b = (Bitmap)new ImagingUtility().DrawBadge(TestFiles.Solid(60, 40, Color.White), "8", Color.Blue);
            Assert.Equal(Color.White.ToArgb(), b.GetPixel(2, 2).ToArgb());
            bool blue = false;
            // Any blue pixel in the lower-right quarter (x 30–59, y 20–39) counts.
            for (int x = 30; x < 60; x++) for (int y = 20; y < 40; y++) blue |= b.GetPixel(x, y).ToArgb() == Color.Blue.ToArgb();
            Assert.True(blue);
        }
    }
}
