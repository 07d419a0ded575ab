/*
 * Checks three helpers of the cloud services library: the device information report, the error
 * dialog's text, and the Imaging thumbnail, resample and byte conversions. Imaging is aliased
 * inside the namespace because a bare Imaging there would otherwise resolve to the sibling
 * namespace CYRINO.Tests.Imaging.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using IXRARIX.CloudServices;
using IXRARIX.CloudServices.Common;
using IXRARIX.CloudServices.Dialogs;
using Xunit;

namespace CYRINO.Tests.CloudServices
{
    using Imaging = IXRARIX.CloudServices.Common.Imaging;

    public class LocalHelpersTests
    {
        [Fact]
        public void DeviceInfoLog_WritesTheReport_WithoutThrowingWhereWmiIsMissing()
        {
            string report = new DeviceInfoLog().AddLogEntries("host: PrintEditor");
            Assert.Contains("OS : " + Environment.OSVersion, report);
            Assert.Contains("Processor Core Count : " + Environment.ProcessorCount, report);
            Assert.EndsWith(Environment.NewLine + Environment.NewLine + "host: PrintEditor", report);
        }

        [Fact]
        public void ErrorDialog_SetError_ShowsTheServiceMessageAndReference()
        {
            using (var dialog = new ErrorDialog())
            {
                var result = new ApplicationState.errorResult { ErrorCode = "E42", Title = "Error report", Message = "Recorded." };
                dialog.SetError("Cannot open file", new InvalidOperationException("bad header"), "Browse", result);
                // Find with true also searches nested controls.
                string details = dialog.Controls.Find("txtDetails", true)[0].Text;
                Assert.Equal("Error report", dialog.Text);
                Assert.StartsWith("Recorded." + Environment.NewLine + Environment.NewLine + "Reference Number: E42", details);
                Assert.Contains("Details: System.InvalidOperationException: bad header", details);
                Assert.Contains("Source: Browse", details);
            }
        }

        [Fact]
        public void Imaging_ThumbnailResampleAndBytes()
        {
            using (var src = new Bitmap(400, 200))
            {
                using (var g = Graphics.FromImage(src)) g.Clear(Color.Red);
                // Here the single size sets the width: 400×200 becomes 150×75.
                Assert.Equal(new Size(150, 75), Imaging.CreateThumbNail(src, 150).Size);
                var square = (Bitmap)Imaging.ResampleImage(src, 100);
                // The 2:1 picture fills only part of the 100×100 square's height, so row 10 is
                // white fill while row 50 falls in the picture.
                Assert.Equal(Color.White.ToArgb(), square.GetPixel(50, 10).ToArgb());
                Assert.Equal(Color.Red.ToArgb(), square.GetPixel(50, 50).ToArgb());
                Assert.Equal(new Size(400, 200), Imaging.ToImage(Imaging.ToByteArray(src)).Size);
            }
        }
    }
}
