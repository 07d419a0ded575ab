/*
 * Runs the PDF rasterizer executable under mono in a child process and checks the BMP files it
 * writes, for a PDF page, a PNG image and an output name without a folder. Run quotes every
 * argument and only asserts that the process exits within 60 seconds; results are judged by
 * opening the written bitmaps.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using CYRINO.Tests.Imaging;
using Xunit;

namespace CYRINO.Tests.PDFRasterizer
{
    public class PDFRasterizerTests
    {
        // Runs the program as its README shows: mono CYRINO.Imaging.PDFRasterizer.exe saveasbmpimagefile <log> <input> <dpi> <outBmp> <page>
        private static void Run(params string[] args)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CYRINO.Imaging.PDFRasterizer.exe");
            // UseShellExecute = false starts mono directly, and the child inherits this process's
            // working directory.
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\""))) { UseShellExecute = false };
            using (var p = Process.Start(psi))
                Assert.True(p.WaitForExit(60000));
        }

        [Fact]
        public void SaveAsBmpImageFileWritesPdfPageAndImageAsBmp()
        {
            string dir = TestFiles.Dir();
            string pdfBmp = Path.Combine(dir, "out", "page.bmp"), pngBmp = Path.Combine(dir, "out", "image.bmp");
            Run("saveasbmpimagefile", Path.Combine(dir, "log.txt"), TestFiles.Pdf(dir), "72", pdfBmp, "0");
            Run("saveasbmpimagefile", Path.Combine(dir, "log.txt"), TestFiles.Png(dir, 4, 3, Color.Green), "96", pngBmp, "0");
            using (var page = new Bitmap(pdfBmp))
            using (var image = new Bitmap(pngBmp))
            {
                // At 72 dpi the page renders as 72 by 144 pixels; a pixel near the left edge must
                // be close to red and one near the right edge close to white.
                Assert.Equal(new Size(72, 144), page.Size);
                Assert.True(TestFiles.Near(Color.Red, page.GetPixel(5, 70)));
                Assert.True(TestFiles.Near(Color.White, page.GetPixel(66, 70)));
                // (3, 2) is the last pixel of the 4 by 3 image and must be exactly green.
                Assert.Equal(Color.Green.ToArgb(), image.GetPixel(3, 2).ToArgb());
            }
        }

        [Fact]
        public void SaveAsBmpImageFileWritesABareOutputNameToTheCurrentFolder()
        {
            string dir = TestFiles.Dir(), bmp = "bare" + Guid.NewGuid().ToString("N") + ".bmp";
            // The bare name resolves against the child's working directory, which is the same as
            // this process's. So new Bitmap opens the file the child wrote, and it is deleted
            // afterwards.
            Run("saveasbmpimagefile", Path.Combine(dir, "log.txt"), TestFiles.Png(dir, 4, 3, Color.Green), "96", bmp, "0");
            using (var image = new Bitmap(bmp))
                Assert.Equal(Color.Green.ToArgb(), image.GetPixel(3, 2).ToArgb());
            File.Delete(bmp);
        }
    }
}
