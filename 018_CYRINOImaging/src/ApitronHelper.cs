/*
 * Wraps the Apitron rasterizer to turn pages of a PDF file into images, either saved to disk or
 * returned as Image objects, and to read page sizes and counts. Every method opens the source file
 * read-only with FileShare.ReadWrite, so a file that another process holds open for writing can
 * still be read. It then builds a Document on that stream and disposes both before returning. Page
 * indexes passed in are zero-based, as the full-document loop indexes Pages from 0. The
 * fixed-width methods take a pixel width and derive the height from the page's aspect ratio.
 */
namespace CYRINO.Imaging
{
    using Apitron.PDF.Rasterizer;
    using Apitron.PDF.Rasterizer.Configuration;
    using Apitron.PDF.Rasterizer.ErrorHandling;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;

    public static class ApitronHelper
    {
        /// <summary>
        /// Renders only the first page at a pixel size equal to the page's Width and Height
        /// truncated to int, saves it as PNG to outputFile and returns that path. The return inside
        /// the loop ends on the first page, so null comes back only when the document has no pages.
        /// </summary>
        public static string PDFPageToPNG(string sourceFile, string outputFile)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    //render the first page
                    var i = 0;
                    foreach (var page in document.Pages)
                    {
                        if (i == 0)
                        {
                            using (var image = page.Render((int)page.Width, (int)page.Height, new RenderingSettings(), null))
                            {
                                image.Save(outputFile, ImageFormat.Png);
                                return outputFile;
                            }
                        }
                        i++;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Renders one page at the given dpi in both axes, optionally in the library's high-speed
        /// mode, and hands back the Image. The caller owns the image and should dispose it, since
        /// nothing here does.
        /// </summary>
        public static Image PDFPageToImage(string sourceFile, int pageNumber, int dpi, bool highspeed = false)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    var page = document.Pages[pageNumber];
                    var renderSettings = new RenderingSettings();
                    if (highspeed)
                    {
                        renderSettings.RenderMode = RenderMode.HighSpeed;
                    }
                    var res = new Resolution(dpi, dpi);
                    return page.Render(res, renderSettings, null);
                }
            }
        }

        /// <summary>
        /// Renders the page at the given dpi and saves it to outputFile in the given format,
        /// returning outputFile unchanged. The file name's extension is not matched to the format.
        /// </summary>
        public static string PDFPageToImageFile(string sourceFile, string outputFile, int pageNumber, ImageFormat format, int dpi)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    using (var image = document.Pages[pageNumber].Render(new Resolution(dpi, dpi), new RenderingSettings(), null))
                    {
                        image.Save(outputFile, format);
                        return outputFile;
                    }
                }
            }
        }

        /// <summary>
        /// Despite the name, the image is saved in the supplied format.
        /// </summary>
        public static string PDFPageToFixedWidthPNG(string sourceFile, string outputFile, int pageNumber, ImageFormat format, int horizontalResolution)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    var page = document.Pages[pageNumber];
                    // Height follows the page's aspect ratio and is truncated by the int cast, so
                    // a page 612 wide and 792 high at horizontalResolution 1000 gives 1294 pixels.
                    using (var image = page.Render(horizontalResolution, (int)((page.Height / page.Width) * horizontalResolution), new RenderingSettings(), null))
                    {
                        image.Save(outputFile, format);
                        return outputFile;
                    }
                }
            }
        }

        /// <summary>
        /// Renders every page to its own file and returns the paths in page order, or an empty list
        /// for a document with no pages.
        /// </summary>
        public static List<string> PDFPacketToFixedWidthImages(string sourceFile, string outputFile, ImageFormat format, int horizontalResolution)
        {
            // Only the bare name is kept, so the directory of outputFile is dropped and files are
            // written relative to the current working directory. For example, outputFile
            // C:\out\report.pdf with PNG gives report_0.png, report_1.png and so on.
            string filename = Path.GetFileNameWithoutExtension(outputFile);
            var imageFiles = new List<string>();
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    for (int i = 0; i < document.Pages.Count; i++)
                    {
                        var image_fi = String.Format("{0}_{1}{2}", filename, i, GetExtensionFromImageFormat(format));
                        var page = document.Pages[i];
                        using (var page_image = page.Render(horizontalResolution, (int)((page.Height / page.Width) * horizontalResolution), new RenderingSettings(), null))
                        {
                            page_image.Save(image_fi, format);
                            imageFiles.Add(image_fi);
                        }
                    }
                }
            }
            return imageFiles;
        }

        /// <summary>
        /// Compares the format with ImageFormat.Equals, which matches on the format's Guid, and
        /// falls back to .unknown for anything not listed. MemoryBmp shares .bmp with Bmp, and a
        /// null argument throws on the first Equals call.
        /// </summary>
        public static string GetExtensionFromImageFormat(ImageFormat img)
        {
            if (img.Equals(ImageFormat.Jpeg))
                return ".jpg";
            if (img.Equals(ImageFormat.Png))
                return ".png";
            else if (img.Equals(ImageFormat.Gif))
                return ".gif";
            else if (img.Equals(ImageFormat.Bmp))
                return ".bmp";
            else if (img.Equals(ImageFormat.Tiff))
                return ".tif";
            else if (img.Equals(ImageFormat.Icon))
                return ".ico";
            else if (img.Equals(ImageFormat.Emf))
                return ".emf";
            else if (img.Equals(ImageFormat.Wmf))
                return ".wmf";
            else if (img.Equals(ImageFormat.Exif))
                return ".exif";
            else if (img.Equals(ImageFormat.MemoryBmp))
                return ".bmp";
            else
                return ".unknown";
        }

        /// <summary>
        /// Reads the page's Width and Height in the library's page units, narrowed to float,
        /// without rendering anything.
        /// </summary>
        public static SizeF PDFPageSize(string sourceFile, int pageNumber)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    var page = document.Pages[pageNumber];
                    return new SizeF((float)page.Width, (float)page.Height);
                }
            }
        }

        /// <summary>
        /// Renders at most maxPages pages from the start of the document in high-speed mode and
        /// returns them in memory. A maxPages of zero or less yields an empty list, and the caller
        /// must dispose every returned Image.
        /// </summary>
        public static List<Image> PDFPagesToImages(string sourceFile, int maxPages, ImageFormat format, int horizontalResolution)
        {
            var images = new List<Image>();
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    for (var i = 0; i < Math.Min(maxPages, document.Pages.Count); i++)
                    {
                        var page = document.Pages[i];
                        images.Add(page.Render(horizontalResolution, (int)((page.Height / page.Width) * horizontalResolution), new RenderingSettings { RenderMode = RenderMode.HighSpeed }, null));
                    }
                }
            }
            return images;
        }

        /// <summary>
        /// Opens the whole document just to count its pages through LINQ's Count over Pages.
        /// </summary>
        public static int GetPageCount(string sourceFile)
        {
            using (var fileStream = new FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (var document = new Document(fileStream))
                {
                    return document.Pages.Count();
                }
            }
        }
    }
}
