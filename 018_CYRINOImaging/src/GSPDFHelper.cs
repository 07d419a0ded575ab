/*
 * Drives the Ghostscript console executable and pdfinfo.exe, both looked up in the application's
 * base directory, to split PDFs, convert pages to PNG or JPEG, resave as PDF 1.4 and read a page
 * count. Each public converter builds a command line and hands it to one of two runners: GS waits
 * up to 60 seconds, while GSTask waits up to 90 and returns a task tied to the process's Exited
 * event. Output paths are forced to the extension of the target format. Multi-page outputs use
 * Ghostscript's %03d pattern, which it fills with a zero-padded page number. Page numbers passed
 * to -dFirstPage and -dLastPage are one-based, as Ghostscript counts them.
 */
namespace CYRINO.Imaging
{
    using System;
    using System.Diagnostics;
    using System.Linq;
    using System.Text;
    using System.IO;
    using System.Threading.Tasks;

    /// <summary>
    /// Helper class for the ghost script pdf tools. requires the executibles to reside in the same folder as the binaries
    /// </summary>
    public static class GSPDFHelper
    {
        /// <summary>
        /// Copies pages start through end into one PDF; outputFile's extension is replaced with
        /// .pdf, so out\part.txt becomes out\part.pdf.
        /// </summary>
        public static Task ExtractPageRangeFromPDFAsync(int start, int end, string sourceFile, string outputFile)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".pdf";
            return GSTask(String.Format(" -sDEVICE=pdfwrite -dNOPAUSE -dBATCH -dSAFER -dFirstPage={0} -dLastPage={1} -sOutputFile=\"{2}\" \"{3}\"", start, end, resultPath, sourceFile), resultPath);
        }
        /// <summary>
        /// Writes each page as its own PDF, so report.pdf gives report-001.pdf, report-002.pdf and
        /// so on in outputDir.
        /// </summary>
        public static Task ExtractAllPagesFromPDFAsync(string sourceFile, string outputDir)
        {
            var resultPath = Path.Combine(outputDir, Path.GetFileNameWithoutExtension(sourceFile)) + "-%03d.pdf";
            return GSTask(String.Format(" -sDEVICE=pdfwrite -dNOPAUSE -dBATCH -dSAFER -sOutputFile=\"{0}\" \"{1}\"", resultPath, sourceFile), resultPath);
        }

        /// <summary>
        /// Renders at dpi times downscaleFactor and lets Ghostscript shrink the result by that
        /// factor. With dpi 100 and the default 3 it renders at 300 and writes pixel dimensions
        /// matching 100 dpi, smoothed by the supersampling. png16m is 24-bit colour, and the
        /// AlphaBits settings turn on anti-aliasing for graphics and text.
        /// </summary>
        public static Task PDFPageToPNGAsync(int dpi, int page, string sourceFile, string outputFile, int downscaleFactor = 3)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".png";
            return GSTask(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=png16m -dGraphicsAlphaBits=4 -dTextAlphaBits=4 -r{0} -dDownScaleFactor={4} -dFirstPage={3} -dLastPage={3} -sOutputFile=\"{1}\" \"{2}\"",
                            dpi * downscaleFactor, resultPath, sourceFile, page, downscaleFactor), resultPath);
        }

        /// <summary>
        /// Writes one PNG per page at the requested dpi without downscaling; file names follow the
        /// -%03d pattern.
        /// </summary>
        public static Task PDFPagesToPNGAsync(int dpi, string sourceFile, string outputDir)
        {
            var resultPath = Path.Combine(outputDir, Path.GetFileNameWithoutExtension(sourceFile)) + "-%03d.png";
            return GSTask(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=png16m -dGraphicsAlphaBits=4 -dTextAlphaBits=4 -r{0}  -sOutputFile=\"{1}\" \"{2}\"",
                            dpi, resultPath, sourceFile), resultPath);
        }
        /// <summary>
        /// Converts a single page to JPEG at the given dpi, with no anti-aliasing options.
        /// </summary>
        public static Task PDFPageToJPGAsync(int dpi, int page, string sourceFile, string outputFile)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".jpg";
            return GSTask(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=jpeg -r{0} -dFirstPage={3} -dLastPage={3} -sOutputFile=\"{1}\" \"{2}\"",
                            dpi, resultPath, sourceFile, page), resultPath);
        }
        /// <summary>
        /// Although it returns a Task, the call blocks the calling thread in WaitForExit for up to
        /// 90 seconds and kills Ghostscript if it is still running by then. The task completes when
        /// Exited fires and carries the process object.
        /// </summary>
        static Task<Process> GSTask(string arguments, string outputPath)
        {
            var appDir = AppDomain.CurrentDomain.BaseDirectory;
            var startInfo = new ProcessStartInfo
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                FileName = Path.Combine(appDir, "gswin32c.exe"),
                RedirectStandardError = true,
                RedirectStandardOutput = true,
                Arguments = arguments
            };
            // EnableRaisingEvents is required for Exited to be raised at all; without it the
            // returned task would never complete.
            var process = new Process() { StartInfo = startInfo, EnableRaisingEvents = true };

            var tcs = new TaskCompletionSource<Process>();
            EventHandler callback = null;
            // The handler is stored in a variable first so it can unsubscribe itself before
            // disposing the process.
            callback = (sender, args) =>
            {
                tcs.SetResult(process);
                process.Exited -= callback;
                process.Dispose();
            };
            process.Exited += callback;
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            // Standard output and error are redirected and drained asynchronously, so a tool that
            // writes a lot cannot block on a full pipe until this timeout kills it.
            if (!process.WaitForExit(90000))
            {
                process.Kill();
            }
            return tcs.Task;
        }

        /// <summary>
        /// Synchronous twin of PDFPageToPNGAsync with the same supersampling. It returns the .png
        /// path Ghostscript was told to write, whether or not the file was produced.
        /// </summary>
        public static string PDFPageToPNG(int dpi, int page, string sourceFile, string outputFile, int downscaleFactor = 3)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".png";
            GS(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=png16m -dGraphicsAlphaBits=4 -dTextAlphaBits=4 -r{0} -dDownScaleFactor={4} -dFirstPage={3} -dLastPage={3} -sOutputFile=\"{1}\" \"{2}\"",
                            dpi * downscaleFactor, resultPath, sourceFile, page, downscaleFactor), resultPath);
            return resultPath;
        }

        public static string PDFPageToJPG(int dpi, int page, string sourceFile, string outputFile)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".jpg";
            GS(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=jpeg -r{0} -dFirstPage={3} -dLastPage={3} -sOutputFile=\"{1}\" \"{2}\"",
                            dpi, resultPath, sourceFile, page), resultPath);
            return resultPath;
        }

        public static string ExtractPageRangeFromPDF(int start, int end, string sourceFile, string outputFile)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".pdf";
            GS(String.Format(" -sDEVICE=pdfwrite -dNOPAUSE -dBATCH -dSAFER -dFirstPage={0} -dLastPage={1} -sOutputFile=\"{2}\" \"{3}\"", start, end, resultPath, sourceFile), resultPath);
            return resultPath;
        }

        /// <summary>
        /// Returns outputDir rather than the file names; the page files in it follow the -%03d.png
        /// pattern.
        /// </summary>
        public static string PDFPagesToPNG(int dpi, string sourceFile, string outputDir)
        {
            var path = Path.Combine(outputDir, Path.GetFileNameWithoutExtension(sourceFile)) + "-%03d.png";
            GS(String.Format("  -dSAFER  -dNOPAUSE -dBATCH -sDEVICE=png16m -dGraphicsAlphaBits=4 -dTextAlphaBits=4 -r{0}  -sOutputFile=\"{1}\" \"{2}\"",
                            dpi, path, sourceFile), path);
            return outputDir;
        }

        /// <summary>
        /// Rewrites the PDF with Ghostscript's pdfwrite at compatibility level 1.4 and returns
        /// outputFile with its extension set to .pdf.
        /// </summary>
        public static string PDFDownsaveTo1_4(string sourceFile, string outputFile)
        {
            var fi = new FileInfo(outputFile);
            var resultPath = Path.Combine(fi.DirectoryName, Path.GetFileNameWithoutExtension(fi.Name)) + ".pdf";
            GS(String.Format(" -sDEVICE=pdfwrite -dNOPAUSE -dBATCH -dSAFER -dCompatibilityLevel=1.4 -sOutputFile=\"{0}\" \"{1}\"", resultPath, sourceFile), outputFile);
            return resultPath;
        }

        /// <summary>
        /// Runs Ghostscript synchronously with its output redirected and drained asynchronously,
        /// killing it if it is still running after 60 seconds. Neither the output nor the exit code
        /// reaches the caller.
        /// </summary>
        static void GS(string arguments, string outputPath)
        {
            var appDir = AppDomain.CurrentDomain.BaseDirectory;
            var startInfo = new ProcessStartInfo
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                FileName = Path.Combine(appDir, "gswin32c.exe"),
                RedirectStandardError = true,
                RedirectStandardOutput = true,
                Arguments = arguments
            };
            var process = new Process() { StartInfo = startInfo, EnableRaisingEvents = true };

            EventHandler callback = null;
            callback = (sender, args) =>
            {
                process.Exited -= callback;
                process.Dispose();
            };
            process.Exited += callback;
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            if (!process.WaitForExit(60000))
            {
                process.Kill();
            }
        }
        /// <summary>
        /// Parses pdfinfo's report, whose line reads like "Pages: 12". Splitting on Pages and
        /// taking the last piece leaves ": 12" followed by the rest of the output. Splitting that
        /// on the newline characters leaves ": 12" first, which IntFromDirtyString turns into 12.
        /// If the word is absent, the first line of the whole output is parsed instead, giving -1
        /// when that line holds no digits.
        /// </summary>
        public static int GetPageCount(string filepath)
        {
            var command_output = RunPDFInfo(filepath).Split(new string[] { "Pages" }, StringSplitOptions.None).Last().Split(Environment.NewLine.ToCharArray());
            if (command_output.Length > 0)
                return IntFromDirtyString(command_output[0]);
            return 0;
        }
        /// <summary>
        /// Keeps only the digits and parses them, so "a1b2" gives 12 and "-5" gives 5 because the
        /// sign is dropped. Null, empty or digit-free input gives -1, and a digit string too long
        /// for int makes TryParse fail and set the result to 0.
        /// </summary>
        public static int IntFromDirtyString(string s)
        {
            if (string.IsNullOrEmpty(s))
                return -1;
            var cleansed = string.Join<char>("", s.ToCharArray().Where(x => char.IsDigit(x)));
            if (string.IsNullOrEmpty(cleansed))
                return -1;
            int result = -1;
            int.TryParse(cleansed, out result);
            return result;
        }
        /// <summary>
        /// Runs pdfinfo on the path and returns everything it wrote to standard output, one line
        /// per received line; standard error is read and discarded.
        /// </summary>
        static string RunPDFInfo(string pdfPath)
        {
            Process p = new Process();
            var appDir = AppDomain.CurrentDomain.BaseDirectory;

            p.StartInfo.FileName = Path.Combine(appDir, "pdfinfo.exe");
            p.StartInfo.Arguments = "\"" + pdfPath + "\"";

            // Do not create the black window.
            p.StartInfo.CreateNoWindow = true;
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            p.StartInfo.UseShellExecute = false;
            // Redirect the error output.
            p.StartInfo.RedirectStandardError = true;
            p.StartInfo.RedirectStandardOutput = true;
            p.StartInfo.RedirectStandardInput = true;

            StringBuilder stdOutput = new StringBuilder();
            p.OutputDataReceived += (sender, args) => stdOutput.AppendLine(args.Data);

            // Execute the process.
            try
            {
                p.Start();
                p.StandardInput.WriteLine(p.StartInfo.Arguments);
                p.BeginOutputReadLine();

                // Reading standard error to its end blocks until pdfinfo closes it, normally on
                // exit, while standard output is collected by the event handler.
                var stdError = p.StandardError.ReadToEnd();

                // The parameterless WaitForExit also waits for the asynchronous output handler to
                // finish, so stdOutput is complete before it is returned.
                p.WaitForExit();
            }
            catch (Exception ex)
            {
                // Any failure to start or talk to the process is rethrown as a plain Exception
                // naming the file, with the original kept as the inner exception.
                throw new Exception("OS error while executing " + pdfPath + ": "
                                   + ex.Message, ex);
            }

            return stdOutput.ToString();
        }

    }
}
