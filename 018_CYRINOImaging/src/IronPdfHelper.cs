using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using IronPdf;

namespace CYRINO.Imaging
{
    public class IronPdfHelper
    {
        public static void SetLicense()
        {
            // The value here is replaced by a real key; IsValidLicense and IsLicensed are read but
            // not used.
            string license = @"YOUR-IRONPDF-LICENSE-KEY";
            IronPdf.License.LicenseKey = license;
            var lic = IronPdf.License.IsValidLicense(license);
            var isLicensed = IronPdf.License.IsLicensed;
        }

        /// <summary>
        /// PDF, page and dpi -> image.  This is used to send an image directly to a PowerPoint Pres
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="pageNumber">Pdf page to extract</param>
        /// <param name="dpi">200 = highquality, 72 = suitable for websites</param>
        /// <returns>Image</returns>
        public static System.Drawing.Image PDFPageToImage(string sourceFile, int pageNumber, int dpi, bool highspeed = false)
        {
            if (pageNumber < 0) pageNumber = 0;
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                System.Drawing.Bitmap[] images = pdfDocument.ToBitmap(new List<int>() { pageNumber }, dpi);
                int rotation = 0;
                // Rotation is corrected in the opposite direction to the page's flag: for example
                // Rotated90 is undone by turning 270° clockwise.
                switch (pdfDocument.Pages[pageNumber].PageRotation)
                {
                    case IronPdf.Rendering.PdfPageRotation.None:
                        break;
                    case IronPdf.Rendering.PdfPageRotation.Rotated90:
                        rotation = 270;
                        break;
                    case IronPdf.Rendering.PdfPageRotation.Rotated180:
                        rotation = 180;
                        break;
                    case IronPdf.Rendering.PdfPageRotation.Rotated270:
                        rotation = 90;
                        break;
                }
                if (rotation != 0)
                    return ImagingUtility.RotateImage90Increment(images.First<Bitmap>(), rotation);
                else
                    return images.First<Bitmap>();
            }
        }

        /// <summary>
        /// PDF, page and dpi -> image saved to disk
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="outputFile">Gif, Png or other image type (depends on filename)</param>
        /// <param name="pageNumber">Pdf page to extract</param>
        /// <param name="dpi">200 = highquality, 72 = suitable for websites</param>
        /// <returns>Image</returns>
        public static bool PDFPageToImageFile(string sourceFile, string outputFile, int pageNumber, int dpi, bool highspeed = false)
        {
            System.Drawing.Image pdfImage = PDFPageToImage(sourceFile, pageNumber, dpi, highspeed);
            pdfImage.Save(outputFile, GetImageFormatFromExtension(outputFile));
            return true;
        }

        /// <summary>
        /// Used when fitting content to page.  Will adapt the page width as if it was a drawing release, but will
        /// scale the height down when the page is taller than 24".  Used in
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="outputFile">Png</param>
        /// <param name="pageNumber">Pdf page to extract</param>
        /// <param name="format">png required here</param>
        /// <param name="horizontalResolution">The horizontal resolution we would like</param>
        /// <returns>Image</returns>
        public static string PDFPageToFixedWidthPNG(string sourceFile, string outputFile, int pageNumber, ImageFormat format,
            int horizontalResolution, int rotation90)
        {
            // 0=no rot, 90=90 deg cw rot, 180=180 deg, 270=270

            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                string[] outputs;
                if (!outputFile.Contains("*"))
                {
                    var png = outputFile.IndexOf(".png");
                    if (png > -1)
                        outputFile = outputFile.Insert(png, "*");
                }
                outputs = pdfDocument.ToPngImages(outputFile, new List<int>() { pageNumber }, horizontalResolution, null, 300);
                if (outputs.Length > 0)
                {
                    // The sum is taken modulo 360, so 270 plus a 90 flag is no turn.
                    rotation90 = (rotation90 + GetPageRotation(pdfDocument.Pages[pageNumber])) % 360;
                    if (rotation90 != 0) ImagingUtility.RotateAndOverwrite(outputs[0], rotation90);
                    return outputs[0];
                }
            }
            return null;
        }

        /// <summary>
        /// Get drawing size
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="pageNumber">Pdf page to extract</param>
        /// <returns>Image</returns>
        public static SizeF PDFPageSize(string sourceFile, int pageNumber)
        {
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                return (new SizeF((float)pdfDocument.Pages[pageNumber].PrintWidth, (float)pdfDocument.Pages[pageNumber].PrintHeight));
            }
        }

        /// <summary>
        /// Get drawing size
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="pageNumbers">List of pages to extract</param>
        /// <returns>Image</returns>
        public static Dictionary<int, SizeF> PDFPageSize(string sourceFile, List<int> pageNumbers)
        {
            Dictionary<int, SizeF> rtn = new Dictionary<int, SizeF>();

            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                foreach (int pageNumber in pageNumbers)
                {
                    rtn[pageNumber] = (new SizeF((float)pdfDocument.Pages[pageNumber].PrintWidth, (float)pdfDocument.Pages[pageNumber].PrintHeight));
                }
            }

            return rtn;
        }

        /// <summary>
        /// Used when fitting content to page.  Will adapt the page width as if it was a drawing release, but will
        /// scale the height down when the page is taller than 24".  Used in
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="pageNumber">Pdf page to extract</param>
        /// <param name="horizontalResolution">The horizontal resolution we would like</param>
        /// <returns>Image</returns>
        public static Image PDFPageToFixedWidthImage(string sourceFile, int pageNumber, int horizontalResolution)
        {
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                return pdfDocument.ToBitmap(horizontalResolution, null, new List<int>() { pageNumber }, 96).First();
            }
        }

        /// <summary>
        /// All of the pages in a packet.
        /// </summary>
        /// <param name="sourceFile">Pdf source</param>
        /// <param name="outputFile">Base filename (#.png will be appended)</param>
        /// <param name="format">png required here</param>
        /// <param name="horizontalResolution">The horizontal resolution we would like</param>
        /// <returns>Image</returns>
        public static Dictionary<int, string> PDFPacketToFixedWidthImages(string sourceFile, string outputFile, ImageFormat format,
            int horizontalResolution, IList<int> Pages)
        {
            Dictionary<int, string> rtn = new Dictionary<int, string>();
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                pdfDocument.ToPngImages(outputFile + "*.png", Pages, horizontalResolution, null, 300);
                foreach (int pageNo in Pages)
                {
                    rtn[pageNo] = outputFile + string.Format("{0}.png", pageNo);
                }
            }
            return rtn;
        }


        /// <summary>
        /// IronPDF: Convert PDFs to PNG, JPG, or TIFF Images
        /// https://ironpdf.com/how-to/ironpdf-convert-image/
        /// enumerable
        /// </summary>
        public static List<System.Drawing.Bitmap> PDFPagesToImages(string sourceFile, int maxPages, System.Drawing.Imaging.ImageFormat format,
            int horizontalResolution)
        {
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                int totalPages = Math.Min(pdfDocument.PageCount, maxPages);
                // Page indexes 0 up to N-1, as in the other methods.
                List <int>pageNumbers=  Enumerable.Range(0, totalPages).ToList();
                return pdfDocument.ToBitmap(horizontalResolution, null, pageNumbers, 96).ToList();
            }
        }

        public static int GetPageCount(string sourceFile)
        {
            using (PdfDocument pdfDocument = PdfDocument.FromFile(sourceFile))
            {
                return pdfDocument.PageCount;
            }
        }

        /// <summary>
        /// Degrees that undo the page's rotation flag; it has the same mapping as PDFPageToImage.
        /// </summary>
        private static int GetPageRotation(IronPdf.Pages.PdfPage page)
        {
            switch (page.PageRotation)
            {
                case IronPdf.Rendering.PdfPageRotation.None:
                    break;
                case IronPdf.Rendering.PdfPageRotation.Rotated90:
                    return 270;
                case IronPdf.Rendering.PdfPageRotation.Rotated180:
                    return 180;
                case IronPdf.Rendering.PdfPageRotation.Rotated270:
                    return 90;
            }
            return 0;
        }

        public static string GetExtensionFromImageFormat(ImageFormat img)
        {
            if (img.Equals(ImageFormat.Jpeg)) return ".jpg";
            if (img.Equals(ImageFormat.Png)) return ".png";
            if (img.Equals(ImageFormat.Gif)) return ".gif";
            if (img.Equals(ImageFormat.Bmp)) return ".bmp";
            if (img.Equals(ImageFormat.Tiff)) return ".tif";
            if (img.Equals(ImageFormat.Icon)) return ".ico";
            if (img.Equals(ImageFormat.Emf)) return ".emf";
            if (img.Equals(ImageFormat.Wmf)) return ".wmf";
            if (img.Equals(ImageFormat.Exif)) return ".exif";
            if (img.Equals(ImageFormat.MemoryBmp)) return ".bmp";
            return ".unknown";
        }

        /// <summary>
        /// Only the listed extensions are recognised; ".jpeg", ".tiff" and any other extension fall
        /// back to BMP.
        /// </summary>
        public static ImageFormat GetImageFormatFromExtension(string fileName)
        {
            string ext = Path.GetExtension(fileName).ToLower();
            if (ext == ".jpg") return ImageFormat.Jpeg;
            if (ext == ".png") return ImageFormat.Png;
            if (ext == ".gif") return ImageFormat.Gif;
            if (ext == ".bmp") return ImageFormat.Bmp;
            if (ext == ".tif") return ImageFormat.Tiff;

            return ImageFormat.Bmp;
        }
    }
}
