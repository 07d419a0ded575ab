/*
 * Converts an image file or a PDF page into a BMP file, either straight from command-line values
 * or through an interactive image editor dialog. Main registers the rasterizer licenses, cleans
 * each argument with SanitizeParam and uses the method name to call SaveAsBMPImageFile or
 * GetBMPFromImageDialog. Both paths encode the dialog's MyImage as BMP into a memory buffer and
 * then write those bytes to the output file. Failures go through ErrorHandle, which writes to the
 * path in the shared logFile field and creates a temporary log path when none was given.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Apitron.Licensing;
using Microsoft.VisualBasic.CompilerServices;

namespace CYRINO.Imaging.PDFRasterizer
{
    internal static class modMain
    {
        /// <summary>
        /// Shared by ErrorHandle and WriteLog. It stays empty until Main reads the third argument
        /// or ErrorHandle substitutes a temporary file path.
        /// </summary>
        private static string logFile = "";

        [STAThread]
        public static void Main()
        {
            // GetCommandLineArgs puts the executable path at index 0, so the method name is at
            // index 1, the log path at index 2, and method-specific values start at index 3.
            string[] args = Environment.GetCommandLineArgs();

            // Declared outside the try so the catch can name the requested method, or report "none
            // specified" when the failure comes before the method name is read.
            string method = "none specified";

            try
            {
                // Licenses are registered before any file is loaded or rendered.
                SetupPDFRasterizer();

                // A count of one means only the executable path is present, so no method was
                // requested.
                if (args.Count() <= 1)
                {
                    MessageBox.Show("No parameters specified for import.", "Cannot import");
                    return;
                }

                method = SanitizeParam(args[1]);
                logFile = SanitizeParam(args[2]);

                // The match ignores case because of ToLower. An unknown method name does nothing
                // and falls through to Application.Exit.
                if (method.ToLower() == "saveasbmpimagefile")
                {
                    string InputImageOrPDF = SanitizeParam(args[3]);
                    // Conversions.ToInteger throws on non-numeric text, and the catch below
                    // reports that under this method name.
                    int OutputResolution = Conversions.ToInteger(SanitizeParam(args[4]));
                    string OutputBMP = SanitizeParam(args[5]);
                    int PDFPageNumber = Conversions.ToInteger(SanitizeParam(args[6]));

                    SaveAsBMPImageFile(InputImageOrPDF, ref OutputResolution, ref OutputBMP, ref PDFPageNumber);
                }
                else if (method.ToLower() == "getbmpfromimagedialog")
                {
                    string ImageFileName = SanitizeParam(args[3]);
                    string OriginalPath = SanitizeParam(args[4]);
                    string FileTypeString = SanitizeParam(args[5]);
                    string PDFResolution = SanitizeParam(args[6]);
                    string PDFPageNumber = SanitizeParam(args[7]);

                    // An empty initial browse directory and a zero window handle are passed in.
                    // The returned file name and the OriginalPath value set through ref are not
                    // used afterwards.
                    GetBMPFromImageDialog(ImageFileName, "", IntPtr.Zero, FileTypeString, Conversions.ToInteger(PDFResolution), ref OriginalPath, Conversions.ToInteger(PDFPageNumber));
                }
            }
            catch (Exception ex)
            {
                // showError is true, so every failure that reaches Main also shows a message box.
                ErrorHandle(method, ex.Message, true);
            }

            Application.Exit();
        }

        private static void ErrorHandle(string method, string errorMessage, bool showError)
        {
            // When no log path exists yet, for example after a failure while reading arguments, a
            // temp file path with a .txt extension is used. The message box is forced so the user
            // learns where that log is.
            if (string.IsNullOrEmpty(logFile))
            {
                logFile = Path.ChangeExtension(Path.GetTempFileName(), ".txt");
                showError = true;
            }

            string message = "ERROR in " + method + Environment.NewLine + errorMessage + Environment.NewLine;

            // WriteLog replaces the file instead of appending, so the log only holds the latest
            // error.
            WriteLog(message + errorMessage);

            if (showError)
            {
                MessageBox.Show(message + "More info see: " + logFile, "Import EXE Error");
            }
        }

        private static void WriteLog(string log)
        {
            if (!string.IsNullOrEmpty(logFile))
            {
                try
                {
                    // Deleting and then writing keeps only the last message. Write failures are
                    // swallowed so that logging cannot throw from inside error handling.
                    if (File.Exists(logFile)) File.Delete(logFile);
                    File.WriteAllText(logFile, log);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Returns ImageFileName when the dialog is confirmed and the BMP is written. Returns an
        /// empty string on cancel or on a BMP write failure. For a PDF it also places a copy of the
        /// PDF and a .config file next to the BMP.
        /// </summary>
        public static string GetBMPFromImageDialog(string ImageFileName, string InitialBrowseDir, IntPtr WinHandle, string FileTypeString, int PDFResolution, ref string OriginallySelectedFile, int PDFPageNumber)
        {
            string result;

            ImageEditorDialog Dialog = new ImageEditorDialog();
            WinHandle = IntPtr.Zero;
            Dialog.StartPosition = FormStartPosition.CenterScreen;
            Dialog.ShowRenderTimes = false;
            Dialog.AllPagesVisible = false;
            Dialog.HideScaleUI = true;
            Dialog.TopMost = true;
            // OpenFromDialog sets PDFPageNumber through out, so the page written to the config
            // below is the one chosen in the dialog, not the argument.
            if (Dialog.OpenFromDialog(null, null, "", InitialBrowseDir, true, FileTypeString, PDFResolution, true, out PDFPageNumber, 96))
            {
                // export to selected image file
                try
                {
                    // from selected input image -> output to ImageFileName file input
                    Bitmap OutBit = new Bitmap(Dialog.MyImage);
                    // The bitmap is encoded in memory first and then written in one block to the
                    // target file, which FileMode.Create creates or truncates.
                    MemoryStream bmpStream = new MemoryStream();

                    FileStream oFileStream = new FileStream(ImageFileName, FileMode.Create, FileAccess.ReadWrite);
                    OutBit.Save(bmpStream, ImageFormat.Bmp);

                    byte[] bytes = bmpStream.ToArray();
                    oFileStream.Write(bytes, 0, bytes.Length);
                    oFileStream.Flush();
                    oFileStream.Dispose();

                    bmpStream = null;

                    OutBit.Dispose();
                    OutBit = null;
                }
                catch (Exception ex)
                {
                    ErrorHandle("GetBMPFromImageDialog", "Error writing BMP file. " + ex.Message, true);
                    try { Dialog.MyImage.Dispose(); } catch (Exception) { }
                    Dialog.Dispose();
                    // A failed BMP write returns an empty string, the same result as a cancel,
                    // after the dialog's image and the dialog are released.
                    return "";
                }

                // in case a PDF was opened, copy the PDF here
                try
                {
                    // Example: ImageFileName out\scan.bmp and a selected C:\docs\a.pdf give a copy
                    // at out\scan.pdf, replacing any existing file. They also give out\scan.config
                    // with three lines: C:\docs, the page number and the resolution.
                    if (Dialog.MyFileName.ToLower().EndsWith(".pdf"))
                    {
                        string ExportFileName = Path.ChangeExtension(ImageFileName, ".pdf");
                        File.Copy(Dialog.MyFileName, ExportFileName, true);

                        try
                        {
                            string configFile = Path.ChangeExtension(ImageFileName, ".config");
                            string configLines = Path.GetDirectoryName(Dialog.MyFileName) + Environment.NewLine + PDFPageNumber.ToString() + Environment.NewLine + PDFResolution.ToString();

                            if (File.Exists(configFile)) File.Delete(configFile);

                            File.WriteAllText(configFile, configLines);
                        }
                        catch (Exception ex)
                        {
                            // A config failure is logged without a message box, because the BMP
                            // and the PDF copy already exist.
                            ErrorHandle("GetBMPFromImageDialog", "Error creating export file. " + ex.Message, false);
                        }
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandle("GetBMPFromImageDialog", ex.Message, true);
                }

                InitialBrowseDir = Dialog.LastPathBrowsed;

                result = ImageFileName;

                ImageFileName = Dialog.MyFileName;

                // For a non-PDF selection this is the image file itself.
                OriginallySelectedFile = Dialog.MyFileName;   // indicate via ref what original PDF was selected (if not a PDF use file name)
            }
            else
            {
                // user canceled
                result = "";
            }

            try
            {
                // MyImage may be null after a cancel. The empty catch lets the dialog still be
                // disposed.
                Dialog.MyImage.Dispose();
            }
            catch (Exception)
            {
            }

            Dialog.Dispose();
            Dialog = null;

            return result;
        }

        /// <summary>
        /// Loads the page PDFPageNumber of InputImageOrPDF at OutputResolution and writes it as BMP
        /// to OutPutBMP. Returns false when loading fails or yields no image. The ref parameters
        /// are only read.
        /// </summary>
        public static bool SaveAsBMPImageFile(string InputImageOrPDF, ref int OutputResolution, ref string OutPutBMP, ref int PDFPageNumber)
        {
            bool result = false;

            ImageEditorDialog Dialog = new ImageEditorDialog();
            Dialog.outputResolution = OutputResolution;

            if (Dialog.SetFileByFileName(InputImageOrPDF, PDFPageNumber) && Dialog.MyImage != null)
            {
                // export to selected image file
                string DirPath = Path.GetDirectoryName(OutPutBMP);

                // An empty DirPath means a bare file name relative to the working directory, so no
                // folder is created.
                if (!string.IsNullOrEmpty(DirPath) && !Directory.Exists(DirPath)) Directory.CreateDirectory(DirPath);

                try
                {
                    // Removes earlier output. A failed delete is ignored here, and a file that is
                    // still locked makes the write below fail instead.
                    File.Delete(OutPutBMP);
                }
                catch (Exception)
                {
                }

                Bitmap bmp = new Bitmap(Dialog.MyImage);

                Thread.Sleep(100);
                try
                {
                    // from selected input image -> output to ImageFileName file input
                    MemoryStream bmpStream = new MemoryStream();

                    FileStream oFileStream = new FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite);
                    bmp.Save(bmpStream, ImageFormat.Bmp);

                    byte[] bytes = bmpStream.ToArray();
                    oFileStream.Write(bytes, 0, bytes.Length);
                    oFileStream.Flush();
                    oFileStream.Dispose();

                    bmpStream = null;
                }
                catch (Exception)
                {
                    // If the buffered write fails, Bitmap.Save writes directly to the path as a
                    // second attempt. An exception from this attempt propagates to the catch in
                    // Main.
                    bmp.Save(OutPutBMP, ImageFormat.Bmp);
                }

                bmp.Dispose();
                bmp = null;

                result = true;
            }

            Dialog.Dispose();
            Dialog = null;

            GC.Collect(); // be sure all file handles are closed

            return result;
        }

        private static string SanitizeParam(string param)
        {
            // Quotes are removed and surrounding spaces trimmed. Commas are removed anywhere,
            // including inside paths and numbers, so 1,200 becomes 1200.
            return param.Replace("\"", "").Replace(",", "").Trim();
        }

        private static void SetupPDFRasterizer()
        {
            string key = "YOUR_APITRON_LICENSE_KEY";
            // Both the general license and the rasterizer license are registered as Temporary.
            Apitron.Licensing.License.SetLicense(key, LicenseType.Temporary);

            key = "YOUR_APITRON_RASTERIZER_LICENSE_KEY";
            Apitron.Licensing.RasterizerLicense.SetLicense(key, LicenseType.Temporary);
        }
    }
}
