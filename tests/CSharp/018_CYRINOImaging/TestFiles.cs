/*
 * Builds throwaway inputs for the imaging tests: a fresh temp folder, a two-page PDF written byte
 * by byte, solid-colour bitmaps and PNGs, and a loose colour match. Pdf and Png write fixed names
 * ("two.pdf", "solid.png") into whatever folder they are given, so callers pass a folder from Dir,
 * which is new on each call and keeps those names from clashing. Near compares rendered pixels
 * with a tolerance, since a drawn colour need not come back exact.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;

namespace CYRINO.Tests.Imaging
{
    /// <summary>Small inputs made by the tests: a hand-written PDF and a PNG.</summary>
    internal static class TestFiles
    {
        public static string Dir()
        {
            // The "N" format gives 32 hex digits with no dashes, so every call yields a new folder
            // name.
            string d = Path.Combine(Path.GetTempPath(), "Drawings" + Guid.NewGuid().ToString("N")); // capitals, as users' folders have
            Directory.CreateDirectory(d);
            return d;
        }

        /// <summary>Two pages: 72x144 pt with its left half red; 144x72 pt flagged /Rotate 90 with its left half blue.</summary>
        public static string Pdf(string dir)
        {
            // Each spec is "width height rotate content", where the content is a PDF stream that
            // fills the left half with a colour.
            var pages = new[] { "72 144 0 1 0 0 rg 0 0 36 144 re f", "144 72 90 0 0 1 rg 0 0 72 72 re f" };
            var objs = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R 5 0 R] /Count 2 >>" };
            foreach (string p in pages)
            {
                // Splitting into at most 4 parts keeps the content stream whole even though it
                // contains spaces.
                string[] f = p.Split(new[] { ' ' }, 4);
                // The page becomes object objs.Count + 1 and its stream the next one, for example
                // 3 and 4 for the first page and 5 and 6 for the second, matching the Kids list
                // above.
                objs.Add($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {f[0]} {f[1]}] /Rotate {f[2]} /Contents {objs.Count + 2} 0 R >>");
                // /Length counts characters, which equals bytes here because the stream is plain
                // ASCII.
                objs.Add($"<< /Length {f[3].Length} >>\nstream\n{f[3]}\nendstream");
            }
            var sb = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            // Each offset is taken before its object is appended, so it points at "N 0 obj";
            // character positions equal byte positions only while all the text stays ASCII.
            for (int i = 0; i < objs.Count; i++) { offsets.Add(sb.Length); sb.Append($"{i + 1} 0 obj\n{objs[i]}\nendobj\n"); }
            int xref = sb.Length;
            // The xref covers objects 0 to objs.Count, 7 entries for 6 objects, with object 0 as
            // the usual free head entry.
            sb.Append($"xref\n0 {objs.Count + 1}\n0000000000 65535 f \n");
            // D10 pads every offset to ten digits, which gives each xref entry the fixed 20-byte
            // width the format needs.
            foreach (int o in offsets) sb.Append(o.ToString("D10") + " 00000 n \n");
            sb.Append($"trailer\n<< /Size {objs.Count + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
            string path = Path.Combine(dir, "two.pdf");
            File.WriteAllText(path, sb.ToString());
            return path;
        }

        /// <summary>
        /// The caller owns the returned bitmap and must dispose it.
        /// </summary>
        public static Bitmap Solid(int w, int h, Color c)
        {
            var bmp = new Bitmap(w, h);
            using (var g = Graphics.FromImage(bmp)) g.Clear(c);
            return bmp;
        }

        /// <summary>
        /// Writing to the same folder twice overwrites the earlier PNG.
        /// </summary>
        public static string Png(string dir, int w, int h, Color c)
        {
            string path = Path.Combine(dir, "solid.png");
            using (var bmp = Solid(w, h, c)) bmp.Save(path, ImageFormat.Png);
            return path;
        }

        /// <summary>
        /// Each channel may differ by up to 39, so a pixel that is red with slight smoothing still
        /// counts as red.
        /// </summary>
        public static bool Near(Color a, Color b) => Math.Abs(a.R - b.R) < 40 && Math.Abs(a.G - b.G) < 40 && Math.Abs(a.B - b.B) < 40;
    }
}
