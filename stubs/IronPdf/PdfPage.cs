// A stand-in for IronPdf's page types: the size and rotation flag of one page, as pdfinfo reports them.
namespace IronPdf.Rendering
{
    public enum PdfPageRotation { None = 0, Rotated90 = 90, Rotated180 = 180, Rotated270 = 270 }
}

namespace IronPdf.Pages
{
    public class PdfPage
    {
        /// <summary>Page width in points (1/72 inch), before the rotation flag is applied.</summary>
        public double PrintWidth { get; internal set; }
        /// <summary>Page height in points (1/72 inch), before the rotation flag is applied.</summary>
        public double PrintHeight { get; internal set; }
        public IronPdf.Rendering.PdfPageRotation PageRotation { get; internal set; }
    }
}
