using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using CYRINO.Imaging;
using Xunit;

namespace CYRINO.Tests.Imaging
{
    public class IronPdfHelperTests
    {
        private readonly string dir = TestFiles.Dir();
        private string Pdf => TestFiles.Pdf(dir);

        [Fact]
        public void PageImageUndoesThePageRotationFlag()
        {
            using (var bmp = (Bitmap)IronPdfHelper.PDFPageToImage(Pdf, 1, 72))
            {
                Assert.Equal(new Size(144, 72), bmp.Size);
                Assert.True(TestFiles.Near(Color.Blue, bmp.GetPixel(5, 36)));
                Assert.True(TestFiles.Near(Color.White, bmp.GetPixel(138, 36)));
            }
        }

        [Fact]
        public void PageSizesAreKeyedByTheirOwnPageIndex()
        {
            Assert.Equal(new SizeF(144, 72), IronPdfHelper.PDFPageSize(Pdf, 1));
            var sizes = IronPdfHelper.PDFPageSize(Pdf, new List<int> { 0, 1 });
            Assert.Equal(new SizeF(72, 144), sizes[0]);
            Assert.Equal(new SizeF(144, 72), sizes[1]);
        }

        [Fact]
        public void FixedWidthPngAddsTheTurnModulo360()
        {
            // 90 asked plus 270 that undoes the page's flag is a whole turn: the page stays as drawn.
            string file = IronPdfHelper.PDFPageToFixedWidthPNG(Pdf, Path.Combine(dir, "fw.png"), 1, ImageFormat.Png, 36, 90);
            Assert.Equal(Path.Combine(dir, "fw1.png"), file);
            using (var bmp = new Bitmap(file))
                Assert.Equal(new Size(36, 72), bmp.Size);
            // A packet's pages are limited to the width and drawn at screen resolution, not at that many dots per inch.
            foreach (var page in IronPdfHelper.PDFPagesToImages(Pdf, 2, ImageFormat.Png, 1200))
                Assert.Equal(96, page.HorizontalResolution);
        }
    }
}
