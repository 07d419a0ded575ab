/*
 * Drives ImageEditorDialog on generated PDF and PNG files. Tests that show the dialog arm
 * PressOkWhenLoaded before calling OpenFromDialog, and that timer accepts the dialog once its
 * image is showing or closes it after 30 s. The class sits in the "ImageEditorDialog" xUnit
 * collection, so it runs one test at a time with any other class in that collection.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CYRINO.Imaging;
using Xunit;

namespace CYRINO.Tests.Imaging
{
    [Collection("ImageEditorDialog")]
    public class ImageEditorDialogTests
    {
        private readonly string dir = TestFiles.Dir();

        // Presses OK (the dialog's accept button) a tick after the dialog shows its file (the load itself runs
        // DoEvents, which may tick this timer); cancels after 30 s.
        private static void PressOkWhenLoaded(ImageEditorDialog dlg)
        {
            var picture = dlg.Controls.OfType<PictureBox>().Single();
            // A Windows Forms timer ticks on this thread's message loop, so it fires only while
            // the dialog or a DoEvents call pumps messages.
            var timer = new Timer { Interval = 300 };
            DateTime end = DateTime.Now.AddSeconds(30);
            bool seen = false;
            timer.Tick += (s, e) =>
            {
                // Pressing only on the tick after the image is first seen gives the dialog a full
                // interval to finish showing.
                if (seen) { timer.Stop(); dlg.AcceptButton.PerformClick(); }
                else if (dlg.Visible && picture.Image != null) seen = true;
                else if (DateTime.Now > end) { timer.Stop(); dlg.Close(); }
            };
            timer.Start();
        }

        [Fact]
        public void HiddenUiRendersThePdfPageAtTheOutputDpiOnOk()
        {
            using (var dlg = new ImageEditorDialog())
            {
                PressOkWhenLoaded(dlg);
                Assert.True(dlg.OpenFromDialog(null, null, TestFiles.Pdf(dir), "", false, "pdf", 72, true, out int page, 48));
                Assert.Equal(0, page);
                Assert.Equal(48, dlg.GetScaleFactor);
                using (var bmp = new Bitmap(dlg.PDFImageFileResult))
                {
                    Assert.Equal(new Size(72, 144), bmp.Size);
                    Assert.True(TestFiles.Near(Color.Red, bmp.GetPixel(5, 70)));
                    Assert.True(TestFiles.Near(Color.White, bmp.GetPixel(66, 70)));
                }
            }
        }

        [Fact]
        public void ImageOpenedInTheEditorIsReturnedOnOk()
        {
            using (var dlg = new ImageEditorDialog())
            {
                PressOkWhenLoaded(dlg);
                Assert.True(dlg.OpenFromDialog(null, null, TestFiles.Png(dir, 30, 20, Color.Green), "", false, "image"));
                Assert.Equal(new Size(30, 20), dlg.MyImage.Size);
                Assert.True(TestFiles.Near(Color.Green, ((Bitmap)dlg.MyImage).GetPixel(15, 10)));
            }
        }

        [Fact]
        public void SetFileByFileNameLoadsTheAskedPdfPage()
        {
            using (var dlg = new ImageEditorDialog { outputResolution = 72 })
            {
                Assert.True(dlg.SetFileByFileName(TestFiles.Pdf(dir), 1));
                Assert.True(dlg.IsPDF);
                Assert.Equal(1, dlg.SelectedPage);
                // Page 1 comes back 144×72 at 72 dpi, the other way round from page 0's 72×144 in
                // the first test.
                Assert.Equal(new Size(144, 72), dlg.MyImage.Size);
            }
        }

        [Fact]
        public void NumberOfPagesInPdfIsMinusOneForAMissingFile()
        {
            Assert.Equal(2, ImageEditorDialog.NumberOfPagesInPDF(TestFiles.Pdf(dir)));
            // A missing file gives -1 rather than an exception.
            Assert.Equal(-1, ImageEditorDialog.NumberOfPagesInPDF(Path.Combine(dir, "none.pdf")));
        }
    }
}
