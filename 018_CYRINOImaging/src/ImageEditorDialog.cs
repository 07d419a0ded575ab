/*
 * Runs a modal dialog that loads an image file, one PDF page or a clipboard bitmap, previews it in
 * PictureBox1, and hands the result back through OpenFromDialog. OpenFromDialog configures the
 * toolbar and records a starting image, a file name or a browsed file, then blocks in ShowDialog.
 * The first Activated or Shown event calls SetFileByFileName, which either reads a raster file
 * through ImagingUtility or renders a PDF page through SetPDFFile into a per-page cache. The
 * shared ImagingUtility in ip holds the working image that MakeThumbnail, cropping, rotating and
 * saving all read and replace. editUIHidden switches between an edit mode (crop, reset, clear) and
 * an import mode (scale picker, low-resolution preview, full-resolution render when OK is
 * pressed).
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Metro;

namespace CYRINO.Imaging
{
    /// <summary>
    /// A MetroForm whose controls are built in InitializeComponent; OpenFromDialog is the entry
    /// point callers use, and the public properties are read back after it returns.
    /// </summary>
    public class ImageEditorDialog : MetroForm
    {
        /// <summary>
        /// Holds the working image in m_inputImage; loading a file, pasting or resetting replaces
        /// the whole instance, so a reference kept from before a load points at the old one.
        /// </summary>
        private ImagingUtility ip = new ImagingUtility();

        /// <summary>
        /// Base caption that HasImageChanged and Loading copy into Text; SetFileByFileName rewrites
        /// it to include the loaded file name.
        /// </summary>
        private string m_Caption = "Import Image";

        public ImagingUtility.ImagePixelFormats ImageType;

        /// <summary>
        /// Picks which preset list SetUpScaleDropdown builds and whether GetCustomScale expects
        /// "a/b" or "a:b" text; the caller seeds it through ImperialDefault and reads it back
        /// through GetIsImperial.
        /// </summary>
        private bool ImperialScale { get; set; } = true;
        /// <summary>
        /// Snapshot that btnReset_Click restores; SetInitialImage fills it with a clone of MyImage,
        /// and OpenFromDialog sets it to the caller's starting image.
        /// </summary>
        private Image initialImage;
        private string LastPath;
        /// <summary>
        /// Path waiting to be loaded: OpenFromDialog and the file browser store it here, and the
        /// first activation or OpenFile passes it to SetFileByFileName.
        /// </summary>
        private string initialFileName;
        private string m_MyFileName;

        /// <summary>
        /// Paths that CleanupScratchFiles deletes; SetFileByFileName replaces it with an empty
        /// dictionary on every load.
        /// </summary>
        private Dictionary<int, string> scratchFilename;
        /// <summary>
        /// Cache of rendered PDF pages keyed by zero-based page index, so returning to a page
        /// reuses its bitmap instead of rendering again.
        /// </summary>
        private Dictionary<int, Image> scratchImages;

        /// <summary>
        /// Path of the temporary BMP written by bOK_Click when a PDF page is accepted in import
        /// mode; stays empty in the other paths.
        /// </summary>
        private string m_pdfImageFileResult = "";

        /// <summary>
        /// Render resolution used for PDF previews while the edit UI is hidden; the accepted page
        /// is rendered again at outputResolution in bOK_Click.
        /// </summary>
        private int previewResolution = 24;
        /// <summary>
        /// Replaced by the pdfResolution argument of OpenFromDialog; used for previews in edit mode
        /// and for the final render in import mode.
        /// </summary>
        public int outputResolution = 96;

        /// <summary>
        /// Page index returned through the out parameter of OpenFromDialog once the dialog closes.
        /// </summary>
        private int m_MyPageNumber = 0;
        /// <summary>
        /// Page count from NumberOfPagesInPDF; it is -1 when the file is missing, which leaves the
        /// page combo empty and the paging panel hidden.
        /// </summary>
        private int m_pageCount = 0;
        /// <summary>
        /// Page currently shown; the previous and next handlers step from this value by one.
        /// </summary>
        private int m_SelectedPage = 0;

        private Image m_MyImage;
        private bool m_BrowseFirst;
        private bool m_isPDF;
        private int cropPenSize = 1;

        private bool m_HasChanged = false;

        /// <summary>
        /// Set while code changes the page combo itself, so cmbPageSelection_SelectedIndexChanged
        /// does not start a second render.
        /// </summary>
        private bool isUpdating = false;
        /// <summary>
        /// Toggled by btnCrop_Click; PictureBox1_MouseMove only tracks a selection while it is
        /// true.
        /// </summary>
        private bool isCropping = false;

        /// <summary>
        /// Image actually displayed; CropImage divides the full image size by this image's size to
        /// map selection coordinates back to source pixels.
        /// </summary>
        private Image myThumb;
        /// <summary>
        /// cropX, cropY, cropWidth and cropHeight hold the selection in PictureBox1 client
        /// coordinates, always normalised to a positive width and height.
        /// </summary>
        private int cropX;
        private int cropY;
        private int cropWidth;
        private int cropHeight;
        /// <summary>
        /// Anchor point where the left button went down; the selection is rebuilt from it on every
        /// mouse move.
        /// </summary>
        private int oCropX;
        private int oCropY;
        /// <summary>
        /// Clockwise rotation in steps of 90 (0 to 270) applied to the full-resolution PDF render
        /// on OK; SetPDFFile clears it whenever a page is shown.
        /// </summary>
        private int rotateAngle;
        /// <summary>
        /// Two dashed pens with the same 4-on/4-off pattern, the second offset by 4, so the drawn
        /// outline alternates black and wheat and stays visible on light and dark images.
        /// </summary>
        private Pen cropPen;
        private Pen cropPen2;
        private Color cropPenColor = Color.Black;
        private Color cropPenColor2 = Color.Wheat;

        /// <summary>
        /// Wires the designer controls; Activated is also subscribed inside InitializeComponent,
        /// and the isActive flag keeps the two events from loading the file twice.
        /// </summary>
        public ImageEditorDialog()
        {
            InitializeComponent();
            // Without a window manager (Mono under Xvfb) no Activated comes, so the first load also starts on Shown.
            Shown += ImageEditorDialog_Activated;
        }

        public Exception MyException { get; set; }
        public bool HideScaleUI { get; set; }
        public bool ShowRenderTimes { get; set; }

        /// <summary>
        /// The setter writes m_Caption to Text when true and m_Caption with a trailing "*" when
        /// false, and in both cases disables btnReset, so handlers that enable Reset must do so
        /// after setting this property.
        /// </summary>
        public bool HasImageChanged
        {
            get
            {
                return m_HasChanged;
            }
            set
            {
                m_HasChanged = value;
                if (value)
                    Text = m_Caption;
                else
                    Text = m_Caption + "*";

                btnReset.Enabled = false;
            }
        }

        /// <summary>
        /// When true, SetPDFFile polls the cache up to ten times at 500 ms before rendering a page
        /// itself.
        /// </summary>
        private bool renderingOtherPages = false;
        /// <summary>
        /// Set through AllPagesVisible; btnAllPages is shown only when this is true and a PDF with
        /// more than one page is loaded with the edit UI hidden.
        /// </summary>
        private bool canShowAllPageImport = false;
        /// <summary>
        /// Copied from the hideUI argument; true means import mode (scale picker, low-resolution
        /// preview, full render on OK), false means edit mode with crop, reset and clear.
        /// </summary>
        private bool editUIHidden;
        public bool AllPagesVisible
        {
            set
            {
                canShowAllPageImport = value;
            }
        }

        /// <summary>
        /// Set only by btnAllPages_Click; the caller reads ImportAllPages after the dialog returns
        /// OK to decide whether to import every page.
        /// </summary>
        private bool _importAllPages = false;
        public bool ImportAllPages
        {
            get
            {
                return _importAllPages;
            }
        }

        public ImagingUtility ImageDetails { get { return ip; } set { ip = value; } }
        public bool IsPDF { get { return m_isPDF; } set { m_isPDF = value; } }

        public string PDFImageFileResult { get { return m_pdfImageFileResult; } set { m_pdfImageFileResult = value; } }
        /// <summary>
        /// Exposes rotateAngle, so a caller can read the rotation applied to a PDF page or preset
        /// one.
        /// </summary>
        public int PDFImageRotation { get { return rotateAngle; } set { rotateAngle = value; } }
        public bool BrowseFirst { get { return m_BrowseFirst; } set { m_BrowseFirst = value; } }

        public Image MyImage { get { return m_MyImage; } set { m_MyImage = value; } }

        public string MyFileName { get { return m_MyFileName; } set { m_MyFileName = value; } }

        public string LastPathBrowsed { get { return LastPath; } set { LastPath = value; } }

        /// <summary>
        /// Zero-based page index of the PDF page last shown by SetPDFFile.
        /// </summary>
        public int SelectedPage
        {
            get { return m_SelectedPage; }
            set { m_SelectedPage = value; }
        }

        /// <summary>
        /// Mirrors the checked state of chkImageStretch, which MakeThumbnail reads to decide
        /// whether to scale small images up to the box.
        /// </summary>
        public bool StretchImage
        {
            get { return chkImageStretch.Checked; }
            set { chkImageStretch.Checked = value; }
        }

        /// <summary>
        /// IronPdfHelper.SetLicense is also called at each entry point that may touch a PDF, so
        /// whichever runs first sets it up.
        /// </summary>
        private void ImageEditorDialog_Load(object sender, EventArgs e)
        {
            IronPdfHelper.SetLicense();
        }

        /// <summary>
        /// Matches the toolbar backgrounds to the form and hides the paging panel; SetPDFFile shows
        /// the panel again for documents with more than one page.
        /// </summary>
        private void SetupUI()
        {
            pagingBar.BackColor = BackColor;
            pagingPanel.BackColor = BackColor;
            Bar1.BackColor = BackColor;
            pagingPanel.Visible = false;
        }

        /// <summary>
        /// Passes this form as owner so the message box stays modal over the dialog instead of the
        /// caller's window.
        /// </summary>
        private void ShowError(string msg)
        {
            MessageBox.Show(this, msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Enables paste when the clipboard holds a Bitmap or lists at least one file whose
        /// lower-cased extension occurs as a substring of the list string, for example ".jpg"
        /// inside "*.jpg" or ".tif" inside "*.tiff"; any clipboard exception disables paste.
        /// </summary>
        private void UpdatePasteMenu()
        {
            try
            {
                IDataObject iData = Clipboard.GetDataObject();

                bool pasteEnabled = iData.GetDataPresent(typeof (Bitmap));

                if (Clipboard.ContainsFileDropList())
                {
                    string[] filenames = Clipboard.GetFileDropList().Cast<string>().ToArray();

                    foreach (string filePath in filenames)
                    {
                        string extension = Path.GetExtension(filePath);

                        if (!string.IsNullOrEmpty(extension) && "*.pdf, *.png, *.gif, *.jpg, *.bmp, *.tiff, *.wmf, *.emf".Contains(extension.ToLower()))
                        {
                            pasteEnabled = true;
                            break;
                        }

                    }
                }

                String clipText = (string)iData.GetData(typeof (String));

                btnPaste.Enabled = pasteEnabled;
            }
            catch (Exception)
            {
                btnPaste.Enabled = false;
            }
        }

        /// <summary>
        /// Browses for a file; on cancel nothing changes, otherwise cached pages are dropped and
        /// the chosen file, stored in initialFileName by OpenFromDialog_Internal, is loaded.
        /// </summary>
        private void OpenFile()
        {
            IronPdfHelper.SetLicense();
            if (!OpenFromDialog_Internal(this, LastPath, ""))
                return;
            CleanupScratchFiles();
            scratchFilename?.Clear();
            scratchImages?.Clear();
            if (!string.IsNullOrEmpty(initialFileName))
            {
                SetFileByFileName(initialFileName);
            }
        }

        #region Opendialog

        /// <summary>
        /// Convenience overload: 96 for resolution and scale, edit UI shown, imperial units, and
        /// the returned page number discarded.
        /// </summary>
        public bool OpenFromDialog(IWin32Window owner, Image StartingImage, string StartingFileName, string InitialDirectory, bool BrowseForFileFirst, string FileTypeString)
        {
            int pdfPageNumber;
            return OpenFromDialog(owner, StartingImage, StartingFileName, InitialDirectory, BrowseForFileFirst, FileTypeString, 96, false, out pdfPageNumber, 96, true);
        }

        /// <summary>
        /// Configures the toolbar for edit or import mode, records the starting source and blocks
        /// in ShowDialog; it returns true only when the dialog closes with OK, and a file name is
        /// loaded later on activation, not here.
        /// </summary>
        public bool OpenFromDialog(IWin32Window owner, Image StartingImage, string StartingFileName, string InitialDirectory, bool BrowseForFileFirst, string FileTypeString, int pdfResolution, bool hideUI, out int PDFPageNumber, float scaleFactor, bool ImperialDefault = true)
        {
            IronPdfHelper.SetLicense();
            // OK stays disabled until EnableMenus finds an image in ip.
            bOK.Enabled = false;
            // In import mode crop, reset and clear are hidden and the scale picker is shown; both
            // rotate buttons and All Pages start hidden in either mode.
            btnCrop.Visible = !hideUI;
            btnRotate1.Visible = false;
            btnRotate2.Visible = false;
            btnReset.Visible = !hideUI;
            btnClear.Visible = !hideUI;
            btnScale.Visible = hideUI;

            editUIHidden = hideUI;
            btnAllPages.Visible = false;

            PDFPageNumber = 0;

            // Cleared here and overwritten from the last page shown after ShowDialog returns, so a
            // non-PDF result reports page 0.
            m_MyPageNumber = PDFPageNumber;

            // MyImage takes whatever initialImage held before it is replaced below; on a newly
            // created dialog both are null.
            m_MyImage = initialImage;

            initialImage = StartingImage;

            EnableMenus();

            btnPrev.Enabled = false;
            btnNext.Enabled = false;
            lblFileName.Text = "";
            outputResolution = pdfResolution;
            // The float argument is truncated to the int field, so 96.7 becomes 96.
            this.scaleFactor = (int)scaleFactor;
            ImperialScale = ImperialDefault;
            // Passing false keeps the caller's scale unless it is zero or negative, in which case
            // the unit default (96 or 20) is used.
            SetUpScaleDropdown(false);
            // HideScaleUI has the last word on the scale button, whatever hideUI chose above.
            btnScale.Visible = !HideScaleUI;

            ShowInTaskbar = false;
            // With no owner to centre on, the dialog centres on screen and stays on top so it does
            // not open behind other windows.
            if (owner == null)
            {
                StartPosition = FormStartPosition.CenterScreen;
                TopMost = true;
            }
            else
                StartPosition = FormStartPosition.CenterParent;

            // Sources are tried in order: starting image, then file name, then an optional file
            // browser; a file name is only stored here and is loaded on the first activation once
            // the form is visible.
            if (StartingImage != null)
            {
                ip = new ImagingUtility(StartingImage);
                MyImage = ip.m_inputImage;
                MakeThumbnail();
            }
            else if (StartingFileName != null && StartingFileName!="")
            {
                initialFileName = StartingFileName;
            }
            else if (BrowseForFileFirst)
            {
                // Cancelling the browser returns false without ever showing the dialog.
                if (OpenFromDialog_Internal(owner, InitialDirectory, FileTypeString) == false)
                    return false;
            }

            // Import mode gets a smaller window than the designer's 750x500 minimum.
            if (hideUI)
            {
                MinimumSize = new Size( 500,400 );
                Size = new Size( 700,560 );
            }

            DialogResult dr = ShowDialog();

            PDFPageNumber = m_MyPageNumber;

            return dr == DialogResult.OK;
        }

        /// <summary>
        /// Returns the int scale as a float; for the imperial preset "1/8\" = 1'" this is 96, for
        /// "1:50" it is 50.
        /// </summary>
        public float GetScaleFactor
        {
            get { return scaleFactor; }
        }

        public bool GetIsImperial
        {
            get { return ImperialScale; }
        }

        /// <summary>
        /// Only records the chosen path in initialFileName and returns true; loading is left to the
        /// caller. An empty directory falls back to the user's Documents folder.
        /// </summary>
        private bool OpenFromDialog_Internal(IWin32Window owner, string InitialDirectory, string FileTypeString)
        {
            IronPdfHelper.SetLicense();
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                if (InitialDirectory == "") InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                openFileDialog.Multiselect = false;
                openFileDialog.InitialDirectory = InitialDirectory;
                openFileDialog.AddExtension = true;

                // The type string is matched case-insensitively: "image" offers raster formats,
                // "pdf" offers only PDF, anything else offers both.
                switch (FileTypeString.ToLower())
                {
                    case "image":
                        openFileDialog.Filter = "Image Files (*.png, *.gif, *.jpg, *.bmp, *.tiff, *.tif, *.wmf, *.emf)|*.png;*.gif;*.jpg;*.bmp;*.tiff;*.tif;*.wmf;*.emf";
                        openFileDialog.Title = "Select Image File...";

                        break;
                    case "pdf":
                        openFileDialog.Filter = "Image Files (*.pdf)|*.pdf";
                        openFileDialog.Title = "Select PDF File...";

                        break;
                    default:
                        openFileDialog.Filter = "Image Files (*.pdf, *.png, *.gif, *.jpg, *.bmp, *.tiff, *.tif, *.wmf, *.emf)|*.pdf;*.png;*.gif;*.jpg;*.bmp;*.tiff;*.tif;*.wmf;*.emf";
                        openFileDialog.Title = "Select Image or PDF File...";

                        break;
                }

                // A hidden topmost form owns the file dialog so it opens above other topmost
                // windows.
                var form = new System.Windows.Forms.Form { TopMost = true };
                if (openFileDialog.ShowDialog(form) == DialogResult.OK)
                {
                    initialFileName = openFileDialog.FileName;
                    return true;
                }
                return false;
            }
        }
        
        /// <summary>
        /// Loads the first page when the file is a PDF.
        /// </summary>
        public bool SetFileByFileName(string FileName)
        {
            return SetFileByFileName(FileName, 0);
        }
        
        /// <summary>
        /// Loads a raster file or a PDF page into ip and the preview, resetting the caption, page
        /// combo and caches; it returns true even when loading fails, after clearing the state and
        /// showing an error.
        /// </summary>
        public bool SetFileByFileName(string FileName, int pageNumber)
        {
            // Set before the combo is filled so its SelectedIndexChanged handler ignores the
            // programmatic changes.
            isUpdating = true;

            SetupUI();

            Cursor = Cursors.WaitCursor;

            Loading(true, $"Loading {Path.GetFileName(FileName)}...");

            LastPath = Path.GetDirectoryName(FileName);

            initialFileName = FileName;
            MyFileName = FileName;
            // Setting true writes m_Caption to Text and disables Reset until an edit enables it
            // again.
            HasImageChanged = true;

            pagingPanel.Visible = false;

            // Deletes scratch files and empties the page cache before a new dictionary is created,
            // so pages from the previous file cannot be reused.
            CleanupScratchFiles();

            scratchFilename = new Dictionary<int, string>();

            m_Caption = $"Import Image - [{Path.GetFileNameWithoutExtension(MyFileName)}]";

            if (MyFileName != null)
            {
                try
                {
                    // The extension test is case-insensitive, so "Plan.PDF" takes the PDF path.
                    IsPDF = MyFileName.ToLower().EndsWith(".pdf");

                    btnAllPages.Visible = false;

                    if (IsPDF)
                    {
                        m_Caption = $"Import PDF Page - [{Path.GetFileNameWithoutExtension(MyFileName)}]";

                        // A failure to count pages is swallowed and m_pageCount keeps its previous
                        // value.
                        try
                        {
                            m_pageCount = NumberOfPagesInPDF(MyFileName);
                        }
                        catch (Exception ex)
                        {
                            var e = ex.Message;
                        }

                        m_MyPageNumber = pageNumber;
                        cmbPageSelection.ComboBoxEx.Items.Clear();

                        // Combo entries are one-based text over zero-based indices, for example
                        // "Page 1 of 3" at index 0.
                        for (int i = 0; i < m_pageCount; i++)
                            cmbPageSelection.ComboBoxEx.Items.Add($"Page {i + 1} of {m_pageCount}");

                        if (cmbPageSelection.ComboBoxEx.Items.Count > 0)
                            cmbPageSelection.ComboBoxEx.SelectedIndex = 0;

                        cmbPageSelection.ComboWidth = 105;
                        cmbPageSelection.DropDownWidth = cmbPageSelection.ComboWidth;
                        StretchImage = true;

                        // Lets the loading caption paint before the render blocks the UI thread.
                        Application.DoEvents();

                        SetPDFFile(pageNumber);

                        // All Pages is offered only for multi-page PDFs in import mode and only if
                        // the caller allowed it.
                        if (m_pageCount > 1 && editUIHidden)
                        {
                            btnAllPages.Visible = canShowAllPageImport;
                        }
                    }
                    else
                    {
                        pagingPanel.Visible = false;

                        StretchImage = false;

                        // Raster files go through ImagingUtility without stretching, so images
                        // smaller than the box are shown at their own size.
                        ip = new ImagingUtility(MyFileName);
                        MyImage = ip.m_inputImage;

                        MakeThumbnail();
                        lblFileName.Text = "";
                    }

                    // In edit mode this snapshots the loaded image for Reset.
                    SetInitialImage();
                }
                catch
                {
                    // Any failure leaves the dialog empty rather than half loaded: names, path and
                    // images are cleared before the error is shown.
                    m_Caption = $"Import Failed - [{Path.GetFileNameWithoutExtension(MyFileName)}]";
                    initialFileName = "";
                    lblFileName.Text = "";
                    MyFileName = "";
                    HasImageChanged = false;
                    LastPath = "";
                    MyImage = null;
                    PictureBox1.Image = null;
                    Loading(false, "Load failed, try another file?");

                    ShowError("Unable to load file. If you can open the file in another application but not here, please send the image as an attachment to support@vendor.example");
                }
            }

            // Restores m_Caption as the window text once loading is over.
            Loading(false, "");

            EnableMenus();
            isUpdating = false;

            Cursor = Cursors.Default;

            return true;
        }

        /// <summary>
        /// Returns -1 when the file is missing, which SetFileByFileName treats as zero pages.
        /// </summary>
        public static int NumberOfPagesInPDF(string filepath)
        {
            if (File.Exists(filepath))
            {
                return IronPdfHelper.GetPageCount(filepath);
            }

            return -1;
        }

#endregion

        /// <summary>
        /// In edit mode stores a clone as the Reset snapshot so later edits cannot change it,
        /// clears any selection width and marks the image unchanged; in import mode nothing is
        /// snapshot.
        /// </summary>
        public void SetInitialImage()
        {
            if (!editUIHidden)
            {
                initialImage = (Image)MyImage.Clone();
                cropWidth = 0;
                HasImageChanged = false;
            }
        }

        /// <summary>
        /// Shows zero-based page `page` of the current PDF, rendering it into scratchImages unless
        /// cached, and updates the paging controls, preview and page fields.
        /// </summary>
        private void SetPDFFile(int page)
        {
            isUpdating = true;
            lblFileName.Text = "Loading preview...";

            Cursor = Cursors.WaitCursor;
            Application.DoEvents();

            // Navigation limits: with 3 pages, page 0 disables Previous and page 2 disables Next,
            // since 2 is not less than 3 - 1.
            btnPrev.Enabled = page > 0;
            btnNext.Enabled = page < (m_pageCount - 1);
            pagingPanel.Visible = m_pageCount > 1;

            // Each page starts unrotated, so a rotation chosen for one page does not carry to the
            // next.
            rotateAngle = 0;

            if (btnNext.Enabled)
                btnNext.Focus();

            try
            {
                Stopwatch timer = new Stopwatch();
                timer.Start();

                if (scratchImages == null)
                {
                    scratchImages = new Dictionary<int, Image>();
                }

                if (!scratchImages.ContainsKey(page))
                {
                    // When other pages are being rendered, waits up to ten polls of 500 ms for
                    // this page to appear, then 250 ms more, before rendering it here anyway.
                    if (renderingOtherPages)
                    {
                        int tries = 0;
                        lblFileName.Text = "Preview Rendering...";
                        while (!scratchImages.ContainsKey(page) && tries < 10)
                        {
                            tries++;
                            Thread.Sleep(500);
                        }
                        if (tries > 0) Thread.Sleep(250);
                    }
                    // Import mode renders at previewResolution, edit mode at outputResolution,
                    // because in edit mode this render becomes the working image.
                    scratchImages[page] = IronPdfHelper.PDFPageToImage(MyFileName, page, (editUIHidden) ? previewResolution : outputResolution, true);
                }
                else
                {
                    int tries = 0;
                    lblFileName.Text = "Preview Rendering...";
                    while (!scratchImages.ContainsKey(page) && tries < 10)
                    {
                        tries++;
                        Thread.Sleep(500);
                    }
                    if (tries > 0)
                    {
                        Thread.Sleep(250);
                    }
                }

                if (scratchImages.ContainsKey(page))
                {
                    // The cached bitmap becomes the working image itself, so edits to
                    // ip.m_inputImage act on the cached object.
                    ip.m_inputImage = scratchImages[page];
                }

                // Keeps the combo in step with Next and Previous; isUpdating is still true here,
                // so the change does not re-enter this method.
                if (cmbPageSelection.ComboBoxEx.Items.Count > 0)
                    cmbPageSelection.ComboBoxEx.SelectedIndex = page;

                MyImage = ip.m_inputImage;

                MakeThumbnail();

                HasImageChanged = true;

                m_MyPageNumber = page;

                timer.Stop();

                // With ShowRenderTimes the label shows elapsed milliseconds, otherwise it is
                // cleared.
                if (ShowRenderTimes)
                    lblFileName.Text = "PDF rendered in " + timer.ElapsedMilliseconds;
                else
                    lblFileName.Text = "";

                m_SelectedPage = page;

                isUpdating = false;

                Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
                ShowError("Cannot open PDF. " + ex.Message);
            }
        }

        /// <summary>
        /// File.Open with only a mode asks for read-write access with no sharing, so it fails while
        /// another process holds the file; the caller owns and must dispose a returned stream.
        /// </summary>
        private bool TryOpen(string path, out FileStream fs)
        {
            try
            {
                fs = File.Open(path, FileMode.Open);
                return true;
            }
            catch (Exception)
            {
                fs = null;
                return false;
            }
        }

        /** A simple function that opens a path, retries if necessary */

        private FileStream OpenASAP(string path, int maxTries = 3)
        {
            FileStream fileStream = null;

            bool isOpening;
            int tries = 0;
            while ((isOpening = !TryOpen(path, out fileStream)) && tries < maxTries )
            {
                Thread.Sleep(100);
                tries++;
            }

            return fileStream;
        }

        /// <summary>
        /// Deletes each recorded scratch file; one failing delete ends the loop without an error,
        /// and the rendered-page cache is emptied either way.
        /// </summary>
        private void CleanupScratchFiles()
        {
            if (scratchFilename != null)
            {
                try
                {
                    foreach (string filepath in scratchFilename.Values)
                    {
                        File.Delete(filepath);
                    }
                }
                catch
                { }
            }

            scratchImages?.Clear();
        }

        /// <summary>
        /// Ratio denominator of the drawing scale: imperial "1/8\" = 1'" gives 12 / (1/8) = 96,
        /// metric "1:50" gives 50.
        /// </summary>
        private int scaleFactor;
        private TextBoxItem customScaleTextBox;

        /// <summary>
        /// Rebuilds the scale submenu for the current unit: unit buttons, presets, then a custom
        /// box that shows the scale only when no preset matches it.
        /// </summary>
        private void SetUpScaleDropdown(bool resetScaleFactor = true)
        {
            // Falls back to 96 (imperial) or 20 (metric) when asked to reset or when the stored
            // scale is not positive.
            if (resetScaleFactor || scaleFactor <= 0)
            {
                if (ImperialScale)
                    scaleFactor = 96;
                else
                    scaleFactor = 20;
            }

            btnScale.AutoExpandOnClick = true;
            btnScale.SplitButton = false;
            btnScale.SubItems.Clear();

            ButtonItem impButton = new ButtonItem();
            impButton.Text = "Imperial";
            impButton.Checked = ImperialScale;
            impButton.Click += ImperialBtn_Click;
            impButton.Tooltip = "Use imperial scales";
            btnScale.SubItems.Add(impButton);

            ButtonItem metButton = new ButtonItem();
            metButton.Text = "Metric";
            metButton.Checked = !ImperialScale;
            metButton.Click += MetricBtn_Click;
            metButton.Tooltip = "Use metric scales";
            btnScale.SubItems.Add(metButton);

            Separator sep0 = new Separator();
            sep0.SeparatorOrientation = eDesignMarkerOrientation.Vertical;
            btnScale.SubItems.Add(sep0);

            customScaleTextBox = new TextBoxItem();
            customScaleTextBox.Name = "txtCustomScale";
            customScaleTextBox.LostFocus += CustomScaleTextBox_LostFocus;

            // Cleared before the presets are built; MakeButton sets it when a preset's value
            // equals scaleFactor.
            foundScale = false;
            if (ImperialScale)
            {
                btnScale.Text = "1/8\"";
                btnScale.SubItems.Add(MakeButton("1/128\"", 1536, "1/128\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/64\"", 768, "1/64\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/32\"", 384, "1/32\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/16\"", 192, "1/16\" = 1'"));
                btnScale.SubItems.Add(MakeButton("3/32\"", 128, "3/32\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/8\"", 96, "1/8\" = 1'"));
                btnScale.SubItems.Add(MakeButton("3/16\"", 64, "3/16\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/4\"", 48, "1/4\" = 1'"));
                btnScale.SubItems.Add(MakeButton("3/8\"", 32, "3/8\" = 1'"));
                btnScale.SubItems.Add(MakeButton("1/2\"", 24, "1/2\" = 1'"));
                customScaleTextBox.Tooltip = "Enter in format of \"X/X\" or \"X.XX\" where \"X\" represents numbers";
            }
            else
            {
                btnScale.Text = "1:20";
                btnScale.SubItems.Add(MakeButton("1:20", 20));
                btnScale.SubItems.Add(MakeButton("1:50", 50));
                btnScale.SubItems.Add(MakeButton("1:100", 100));
                btnScale.SubItems.Add(MakeButton("1:150", 150));
                btnScale.SubItems.Add(MakeButton("1:200", 200));
                customScaleTextBox.Tooltip = "Enter in format of \"X:X\" or \"X.XX\" where \"X\" represents numbers";

            }

            if (foundScale)
            {
                customScaleTextBox.Text = "";
            }
            else
            {
                if (ImperialScale)
                {
                    // A custom imperial scale divisible by 12 is shown as inches per foot, for
                    // example 60 becomes "1/5\""; 100 stays "100", and metric 75 becomes "1:75".
                    if ((scaleFactor % 12) == 0)
                    {
                        double denom = (double)scaleFactor / (double)12;
                        customScaleTextBox.Text = "1/" + denom.ToString() + "\"";
                    }
                    else
                    {
                        customScaleTextBox.Text = scaleFactor.ToString();
                    }
                }
                else
                {
                    customScaleTextBox.Text = "1:" + scaleFactor.ToString();
                }

                btnScale.Text = customScaleTextBox.Text;
            }

            Separator sep1 = new Separator();
            sep1.SeparatorOrientation = eDesignMarkerOrientation.Vertical;
            btnScale.SubItems.Add(sep1);
            LabelItem customText = new LabelItem();
            customText.Text = "        Custom scale:";
            btnScale.SubItems.Add(customText);
            btnScale.SubItems.Add(customScaleTextBox);
        }

        /// <summary>
        /// Parses the custom text when it loses focus; a positive result is reformatted and stored
        /// as the rounded scaleFactor, otherwise the text reverts to the button's caption. Then the
        /// check marks follow: imperial "3/16" gives 12 * 16 / 3 = 64, which matches the "3/16\""
        /// preset, so that preset is checked and the custom box cleared.
        /// </summary>
        private void CustomScaleTextBox_LostFocus(object sender, EventArgs e)
        {
            bool isFraction = false;
            bool is_one_or_greater = false;
            double numerator = 0;
            double denominator = 0;
            double parsedScale = GetCustomScale(customScaleTextBox.Text, ref isFraction, ref is_one_or_greater, ref numerator, ref denominator);

            if (parsedScale > 0)
            {
                customScaleTextBox.Text = "";

                if (isFraction)
                {
                    customScaleTextBox.Text = numerator.ToString() + (ImperialScale ? "/" : ":") + denominator.ToString() + (ImperialScale ? "\"" : "");
                }
                else if (ImperialScale)
                {
                    if ((parsedScale % 12) == 0)
                    {
                        double denom = parsedScale / (double)12;
                        customScaleTextBox.Text = "1/" + denom.ToString() + "\"";
                    }
                    else
                    {
                        customScaleTextBox.Text = parsedScale.ToString();
                    }
                }
                else
                {
                    customScaleTextBox.Text = "1:" + parsedScale.ToString();
                }
                btnScale.Text = customScaleTextBox.Text;
                scaleFactor = (int)Math.Round(parsedScale);
            }
            else
            {
                customScaleTextBox.Text = btnScale.Text;
            }

            // Preset buttons keep their value in CommandParameter; the unit buttons are skipped so
            // their check marks stay.
            foreach (var item in btnScale.SubItems)
            {
                ButtonItem button = item as ButtonItem;
                if (button != null)
                {
                    if (object.Equals(button.CommandParameter, scaleFactor))
                    {
                        button.Checked = true;
                        customScaleTextBox.Text = "";
                        btnScale.Text = button.Text;
                    }
                    else if (button.Text != "Imperial" &&
                        button.Text != "Metric")
                    {
                        button.Checked = false;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the scale ratio for the text or -1. Any "-" or a leading or trailing separator
        /// is rejected. Imperial "a/b" gives 12 * b / a, so "1/4" is 48; a plain number of 1 or
        /// more is used as is, and below 1 it is read as inches per foot, so 0.25 is 48. Metric
        /// "a:b" gives b / a, so "2:100" is 50, and a plain 0.01 gives 100.
        /// </summary>
        private double GetCustomScale(string CustomScale, ref bool fract, ref bool one_or_greater, ref double num, ref double denom)
        {
            if (!string.IsNullOrEmpty(CustomScale))
            {
                if (CustomScale.Contains("-"))
                    return -1;

                if (ImperialScale)
                {
                    if (CustomScale.StartsWith("/") || CustomScale.EndsWith("/"))
                    {
                        //nothing
                    }
                    else if (CustomScale.Contains("/") && CustomScale.Length >= 3)
                    {
                        // More than one separator makes Split return more than two parts, which
                        // falls through to -1.
                        string[] parts = CustomScale.Split('/');

                        if (parts.Length == 2)
                        {
                            fract = true;

                            // A part that fails to parse leaves 0, which the positive check below
                            // rejects.
                            double.TryParse(NumbersOnly(parts[0], true), out num);
                            double.TryParse(NumbersOnly(parts[1], true), out denom);

                            if (num > 0.0 && denom > 0.0)
                            {
                                double rat = 12 * denom / num;

                                if (rat > 0)
                                {
                                    return rat;
                                }
                            }
                        }
                    }
                    else if (!CustomScale.Contains("/"))
                    {
                        double check = 0;
                        double.TryParse(NumbersOnly(CustomScale, true), out check);
                        if (check != 0)
                        {
                            if (check >= 1)
                            {
                                one_or_greater = true;
                                return check;
                            }
                            check = 12 / check;
                            if (check > 0)
                            {
                                return check;
                            }
                        }
                    }
                }
                else
                {
                    if (CustomScale.StartsWith(":") || CustomScale.EndsWith(":"))
                    {
                        //nothing
                    }
                    else if (CustomScale.Contains(":") && CustomScale.Length >= 3)
                    {
                        string[] parts = CustomScale.Split(':');
                        if (parts.Length == 2)
                        {
                            fract = true;

                            double.TryParse(NumbersOnly(parts[0], true), out num);
                            double.TryParse(NumbersOnly(parts[1], true), out denom);

                            if (num > 0.0 && denom > 0.0)
                            {
                                double rat = denom / num;

                                if (rat > 0)
                                {
                                    return rat;
                                }
                            }
                        }
                    }
                    else if (!CustomScale.Contains(":"))
                    {
                        double check = 0;
                        double.TryParse(NumbersOnly(CustomScale, true), out check);
                        if (check > 0)
                        {
                            if (check >= 1)
                            {
                                one_or_greater = true;
                                return check;
                            }
                            return 1 / check;
                        }
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Keeps digits, and with include_periods also spaces and dots, so "8\"" becomes "8" before
        /// parsing.
        /// </summary>
        private string NumbersOnly(string str, bool include_periods = false)
        {
            if (!string.IsNullOrEmpty(str))
            {
                if (include_periods)
                    return System.Text.RegularExpressions.Regex.Replace(str, "[^0-9 .]", "");
                else
                    return System.Text.RegularExpressions.Regex.Replace(str, "[^0-9]", "");
            }
            return "";
        }

        /// <summary>
        /// Builds a preset item carrying its scale as a boxed int in CommandParameter; if that
        /// value equals scaleFactor it is checked, captions btnScale and sets foundScale.
        /// </summary>
        private ButtonItem MakeButton(string lbl, int scale, string tool_tip = "")
        {
            var presetButton = new ButtonItem();
            presetButton.CommandParameter = scale;
            presetButton.Text = lbl;
            presetButton.Click += Btn_Click;

            if (scaleFactor == scale)
            {
                btnScale.Text = presetButton.Text;
                presetButton.Checked = true;
                foundScale = true;
            }

            if (tool_tip != "")
            {
                presetButton.Tooltip = tool_tip;
            }
            else
            {
                presetButton.Tooltip = lbl;
            }

            return presetButton;
        }

        private bool foundScale = false;

        /// <summary>
        /// Applies a preset: the `as int?` test skips items whose CommandParameter is not an int,
        /// and every other preset is unchecked while the unit buttons keep their marks.
        /// </summary>
        private void Btn_Click(object sender, EventArgs e)
        {
            ButtonItem btn = sender as ButtonItem;
            if (btn != null && btn.CommandParameter != null)
            {
                var scale = btn.CommandParameter as int?;

                if (scale.HasValue)
                {
                    btnScale.Text = btn.Text;
                    scaleFactor = scale.Value;
                    if (customScaleTextBox != null)
                        customScaleTextBox.Text = "";
                    btn.Checked = true;

                    foreach (var item in btnScale.SubItems)
                    {
                        var other = item as ButtonItem;
                        if (other != null &&
                            other != btn &&
                            other.Text != "Imperial" &&
                            other.Text != "Metric")
                        {
                            other.Checked = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Switching units resets the scale to the new unit's default and rebuilds the menu;
        /// clicking the unit already active does nothing.
        /// </summary>
        private void ImperialBtn_Click(object sender, EventArgs e)
        {
            if (!ImperialScale)
            {
                ImperialScale = true;
                SetUpScaleDropdown(true);
            }
        }
        private void MetricBtn_Click(object sender, EventArgs e)
        {
            if (ImperialScale)
            {
                ImperialScale = false;
                SetUpScaleDropdown(true);
            }
        }

        /// <summary>
        /// Refreshes the preview from ip: with stretch on it builds a thumbnail sized to the box,
        /// with stretch off it builds one only for images larger than the box and otherwise shows
        /// the working image itself.
        /// </summary>
        public void MakeThumbnail()
        {
            if (!ip.HasImage)
            {
                // if we fail to have an image, just return
                return;
            }

            // CenterImage centres the preview, which the gap arithmetic in CropImage depends on.
            PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;

            try
            {
                if (chkImageStretch.Checked)
                {
                    myThumb = ip.CreateThumbNail(PictureBox1.Width, PictureBox1.Height);
                }
                else if (ip.Width > PictureBox1.Width || ip.Height > PictureBox1.Height)
                {
                    myThumb = ip.CreateThumbNail(PictureBox1.Width, PictureBox1.Height);
                }
                else
                {
                    myThumb = ip.m_inputImage;
                }

                PictureBox1.Image = myThumb;
            }
            catch (Exception e)
            {
                ShowError("Error creating thumbnail. " + e.Message);
            }
        }

        /// <summary>
        /// Every image tool and OK follow one test, whether ip holds an image.
        /// </summary>
        private void EnableMenus()
        {
            bool enableImageTools = false;
            try
            {
                enableImageTools = ip.m_inputImage != null;
            }
            catch (Exception)
            {
                enableImageTools = false;
            }

            btnCut.Enabled = enableImageTools;
            btnCopy.Enabled = enableImageTools;
            btnClear.Enabled = enableImageTools;
            btnSaveAs.Enabled = enableImageTools;
            btnRotate1.Enabled = enableImageTools;
            btnRotate2.Enabled = enableImageTools;
            btnCrop.Enabled = enableImageTools;

            bOK.Enabled = enableImageTools;
        }

        /// <summary>
        /// Maps the selection from preview to source pixels and replaces the working image with
        /// that region. Either dimension 0 prompts for a selection; both under 20 is refused, one
        /// of them at 20 or more passes.
        /// </summary>
        private void CropImage()
        {
            try
            {
                if (cropWidth == 0 | cropHeight == 0)
                {
                    MessageBox.Show("Select an area of the image, then crop.", "Crop");
                    return;
                }

                if (cropWidth < 20 && cropHeight < 20)
                {
                    MessageBox.Show("Crop area must be greater than 20 pixels.", "Crop");
                    return;
                }

                //Create new bitmap
                int left_gap = Convert.ToInt32((float)(PictureBox1.Width - myThumb.Width) / 2);
                int top_gap = Convert.ToInt32((float)(PictureBox1.Height - myThumb.Height) / 2);

                int point1_cropX = Convert.ToInt32((float)ip.m_inputImage.Width / (float)myThumb.Width * ((float)cropX - left_gap));
                int point1_cropY = Convert.ToInt32((float)ip.m_inputImage.Height / (float)myThumb.Height * ((float)cropY - top_gap));

                int point2_cropWidth = Convert.ToInt32((float)ip.m_inputImage.Width / (float)myThumb.Width * cropWidth);
                int point2_cropHeight = Convert.ToInt32((float)ip.m_inputImage.Height / (float)myThumb.Height * cropHeight);
                
                Image bm = new Bitmap(point2_cropWidth, point2_cropHeight);

                Graphics g = Graphics.FromImage(bm);
                g.DrawImage(
                    ip.m_inputImage, 
                    new Rectangle( 0, 0, point2_cropWidth, point2_cropHeight ),
                    point1_cropX, point1_cropY, 
                    point2_cropWidth, point2_cropHeight, 
                    GraphicsUnit.Pixel );
                g.Dispose();
                //Replace original bitmap and View the new Bitmap
                ip.m_inputImage = bm;
                // Only ip.m_inputImage is replaced; MyImage still refers to the image before the
                // crop until OK copies the working image.
                MakeThumbnail();

                HasImageChanged = true;
            }
            catch (Exception e)
            {
                ShowError("Error cropping image. " + e.Message);
            }
        }

        /// <summary>
        /// A clipboard Bitmap wins; otherwise the first listed file with a known extension is
        /// loaded, and the search stops at that entry even if the file does not exist.
        /// </summary>
        private void CopyFromClipboard()
        {
            IDataObject iData = Clipboard.GetDataObject();

            if (iData.GetDataPresent(typeof(Bitmap)))
            {
                Bitmap bmp = (Bitmap) iData.GetData(typeof(Bitmap));
                MyImage = bmp;
                MyFileName = "";
                // Pasted images get a fresh ImagingUtility and become the new Reset snapshot in
                // edit mode.
                ip = new ImagingUtility(MyImage);
                MakeThumbnail();
                HasImageChanged = true;
                SetInitialImage();
            }
            else if (Clipboard.ContainsFileDropList())
            {
                foreach (string filePath in Clipboard.GetFileDropList())
                {
                    string extension = Path.GetExtension(filePath);

                    if (!string.IsNullOrEmpty(extension) && "*.pdf, *.png, *.gif, *.jpg, *.bmp, *.tiff, *.wmf, *.emf".Contains(extension.ToLower()))
                    {
                        if (File.Exists(filePath))
                        {
                            SetFileByFileName(filePath);
                        }
                        break;
                    }
                }
            }
        }

        #region Cropping Rectangle Handling
        /// <summary>
        /// Crops as soon as the button is released over a selection wider and taller than 5 pixels,
        /// then leaves crop mode and enables Reset; clearing cropWidth keeps a later release from
        /// cropping again.
        /// </summary>
        private void PictureBox1_MouseUp(object sender, MouseEventArgs e)
        {
            if (cropWidth > 5 && cropHeight > 5)
            {
                CropImage();
                cropWidth = 0;
                isCropping = false;
                btnCrop.Checked = isCropping;
                btnReset.Enabled = true;
            }
        }

        /// <summary>
        /// Records the anchor and makes fresh pens for the new drag; Refresh wipes any outline left
        /// by the previous drag.
        /// </summary>
        private void PictureBox1_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                cropX = e.X;
                cropY = e.Y;
                oCropX = e.X;
                oCropY = e.Y;

                float[] dashValues = { 4, 4 };
                cropPen = new Pen(cropPenColor, cropPenSize);
                cropPen.DashStyle = DashStyle.Dash;
                cropPen.DashPattern = dashValues;

                cropPen2 = new Pen(cropPenColor2, cropPenSize);
                cropPen2.DashStyle = DashStyle.Dash;
                cropPen2.DashPattern = dashValues;
                cropPen2.DashOffset = 4;
            }
            PictureBox1.Refresh();
        }

        /// <summary>
        /// While dragging in crop mode, rebuilds the selection from the anchor so it stays positive
        /// in any direction: anchor (100,100) and mouse (60,140) give x 60, width 40, y 100, height
        /// 40.
        /// </summary>
        private void PictureBox1_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                if (isCropping)
                {
                    PictureBox1.Cursor = Cursors.Cross;
                }
                else
                {
                    PictureBox1.Cursor = Cursors.Default;
                }

                if (PictureBox1.Image == null)
                {
                    return;
                }

                if (e.Button == MouseButtons.Left && isCropping)
                {
                    if (e.X - cropX != cropWidth || e.Y - cropY != cropHeight)
                    {
                        PictureBox1.Refresh();

                        #region Draw selection area
                        if (e.Y > oCropY)
                        {
                            cropY = oCropY;
                            cropHeight = e.Y - cropY;
                        }
                        else
                        {
                            cropHeight = oCropY - e.Y;
                            cropY = e.Y;
                        }

                        if (e.X > oCropX)
                        {
                            cropX = oCropX;
                            cropWidth = e.X - cropX;
                        }
                        else
                        {
                            cropWidth = oCropX - e.X;
                            cropX = e.X;
                        }

                        // The outline is drawn straight onto the control rather than in Paint, so
                        // the next Refresh erases it.
                        PictureBox1.CreateGraphics().DrawRectangle(cropPen, cropX, cropY, cropWidth, cropHeight);
                        PictureBox1.CreateGraphics().DrawRectangle(cropPen2, cropX, cropY, cropWidth, cropHeight);
                        #endregion
                    }
                }
            }
            catch (Exception ex)
            {
                ShowError(ex.Message);
            }
        }

        private Color imageBorderColor = Color.FromArgb(181, 181, 181);
        /// <summary>
        /// Draws a one-pixel grey border inside the picture box.
        /// </summary>
        private void PictureBox1_Paint(object sender, PaintEventArgs e)
        {
            Rectangle rec = new Rectangle(0, 0, PictureBox1.Width - 1, PictureBox1.Height - 1);
            e.Graphics.DrawRectangle(new Pen(imageBorderColor, 1), rec);
        }
        #endregion

        private void SaveFileAs()
        {
            try
            {
                // Saves the full-size working image, not the thumbnail the picture box shows.
                if (PictureBox1.Image == null)
                {
                    return;
                }

                SaveFileDialog dlgSaveFile = new SaveFileDialog();
                // The extension test is case-sensitive and falls back to JPEG, so "plan.PNG" is
                // written as JPEG.
                dlgSaveFile.Filter = "Image Files (*.png, *.gif, *.jpg, *.bmp)|*.png;*.gif;*.jpg;*.bmp";

                if (dlgSaveFile.ShowDialog() == DialogResult.OK)
                {
                    if (dlgSaveFile.FileName.EndsWith("bmp"))
                    {
                        ip.m_inputImage.Save(dlgSaveFile.FileName, ImageFormat.Bmp);
                    }
                    else if (dlgSaveFile.FileName.EndsWith("gif"))
                    {
                        ip.m_inputImage.Save(dlgSaveFile.FileName, ImageFormat.Gif);
                    }
                    else if (dlgSaveFile.FileName.EndsWith("png"))
                    {
                        ip.m_inputImage.Save(dlgSaveFile.FileName, ImageFormat.Png);
                    }
                    else
                    {
                        ip.m_inputImage.Save(dlgSaveFile.FileName, ImageFormat.Jpeg);
                    }
                    dlgSaveFile.Dispose();
                }
            }
            catch (Exception ex)
            {
                ShowError("Cannot Save. " + ex.Message);
            }
        }

        /// <summary>
        /// Subscribers to UpdateTextStatus receive each caption passed to Loading, including the
        /// empty one sent when loading ends.
        /// </summary>
        public delegate void StatusTextUpdateHandler(string msg);

        public event StatusTextUpdateHandler UpdateTextStatus;

        private void bBrowse1_Click(object sender, EventArgs e)
        {
            OpenFile();
        }

        /// <summary>
        /// Shows a loading caption and wait cursor, or restores m_Caption, then repaints and pumps
        /// messages so the change is visible before blocking work continues.
        /// </summary>
        private void Loading(bool isloading, string caption)
        {
            if (isloading)
            {
                Text = caption;
                lblFileName.Text = "Loading file...";
                Cursor = Cursors.WaitCursor;
            }
            else
            {
                Text = m_Caption;
                Cursor = Cursors.Default;
            }

            if (UpdateTextStatus != null)
                UpdateTextStatus(caption);

            UpdateFormText();
            Application.DoEvents();
        }

        /// <summary>
        /// Repaints the caption and the status label at once, so they show before long work on the UI thread.
        /// </summary>
        private void UpdateFormText()
        {
            lblFileName.Refresh();
            Refresh();
        }

        /// <summary>
        /// Empties the dialog: with no image in ip, EnableMenus disables the tools and OK.
        /// </summary>
        private void mClear_Click(object sender, EventArgs e)
        {
            MyFileName = "";
            MyImage = null;
            PictureBox1.Image = null;
            ip.m_inputImage = null;
            EnableMenus();
            HasImageChanged = true;
        }

        private void btnClear_Click(object sender, EventArgs e)
        {
            mClear_Click(null, null);
        }

        private void btnOpen(object sender, EventArgs e)
        {
            OpenFile();
        }

        private void btnSaveAs_Click(object sender, EventArgs e)
        {
            SaveFileAs();
        }

        /// <summary>
        /// Copies MyImage to the clipboard without removing it from the dialog, and marks the image
        /// changed.
        /// </summary>
        private void btnCut_Click(object sender, EventArgs e)
        {
            if (MyImage != null)
            {
                Clipboard.SetDataObject(MyImage);
            }

            UpdatePasteMenu();
            HasImageChanged = true;
        }

        private void btnCopy_Click(object sender, EventArgs e)
        {
            if (MyImage != null)
            {
                Clipboard.SetDataObject(MyImage);
            }

            UpdatePasteMenu();
        }

        private void btnPaste_Click(object sender, EventArgs e)
        {
            CopyFromClipboard();
        }
        
        private void btnClear_Click_1(object sender, EventArgs e)
        {
            MyFileName = "";
            MyImage = null;
            PictureBox1.Image = null;
            ip.m_inputImage = null;
            EnableMenus();
            HasImageChanged = true;
        }

        /// <summary>
        /// Toggles crop mode; the button's checked state mirrors it.
        /// </summary>
        private void btnCrop_Click(object sender, EventArgs e)
        {
            isCropping = !isCropping;
            btnCrop.Checked = isCropping;
        }

        /// <summary>
        /// Rotates the working image but leaves rotateAngle unchanged, unlike btnRotate2_Click.
        /// </summary>
        private void btnRotate1_Click(object sender, EventArgs e)
        {
            try
            {
                ip.m_inputImage = ImagingUtility.RotateImage(ip.m_inputImage, false);
                MakeThumbnail();
                HasImageChanged = true;
                btnReset.Enabled = true;
            }
            catch (Exception ex)
            {
                ShowError("Cannot rotate. " + ex.Message);
            }
        }

        private void btnRotate2_Click(object sender, EventArgs e)
        {
            try
            {
                ip.m_inputImage = ImagingUtility.RotateImage(ip.m_inputImage, true);
                MakeThumbnail();
                HasImageChanged = true;
                btnReset.Enabled = true;

                // Counts quarter turns for the PDF re-render: 270 plus 90 wraps to 0.
                rotateAngle += 90;
                if (rotateAngle > 270)
                {
                    rotateAngle = 0;
                }
            }
            catch (Exception ex)
            {
                ShowError("Cannot rotate. " + ex.Message);
            }
        }
        
        /// <summary>
        /// Puts the snapshot back as the working image and restores the file name; it does nothing
        /// when no snapshot exists.
        /// </summary>
        private void btnReset_Click(object sender, EventArgs e)
        {
            if (initialImage != null)
            {
                MyImage = initialImage;
                MyFileName = initialFileName;
                ip = new ImagingUtility(MyImage);
                MakeThumbnail();
                HasImageChanged = true;
                btnReset.Enabled = false;
            }
        }

        /// <summary>
        /// Flips the stretch state by hand and redraws the preview.
        /// </summary>
        private void chkImageStretch_Click(object sender, EventArgs e)
        {
            chkImageStretch.Checked = !chkImageStretch.Checked;
            MakeThumbnail();
        }

        /// <summary>
        /// Decides what MyImage holds when OK closes the dialog. In import mode a PDF page is
        /// rendered again at outputResolution, rotated by rotateAngle and saved to a temporary BMP
        /// named in PDFImageFileResult; a raster file is read again from disk; a pasted image is
        /// taken from ip. In edit mode the working image is returned. Any failure closes with Abort
        /// and the exception in MyException.
        /// </summary>
        private void bOK_Click(object sender, EventArgs e)
        {
            try
            {
                if (editUIHidden)
                {
                    if (IsPDF)
                    {
                        lblFileName.Text = "Creating full res image from pdf...";
                        Application.DoEvents();
                        MyImage = IronPdfHelper.PDFPageToImage(MyFileName, m_SelectedPage, outputResolution, true);

                        if (rotateAngle > 0)
                        {
                            MyImage = ImagingUtility.RotateImage90Increment(MyImage, rotateAngle);
                        }

                        try
                        {
                            PDFImageFileResult = Path.ChangeExtension(Path.GetTempFileName(), ".bmp");
                            MyImage.Save(PDFImageFileResult, ImageFormat.Bmp);
                        }
                        catch (System.Exception ex)
                        {
                            // A failed temp save is rethrown so the outer catch closes the dialog
                            // with Abort.
                            MyException = new Exception("Cannot save PDF temp image." + ex.Message);
                            DialogResult = DialogResult.Abort;
                            throw MyException;
                        }
                    }
                    else if (!string.IsNullOrEmpty(MyFileName))
                        MyImage = new Bitmap(MyFileName);
                    else
                        MyImage = ip.m_inputImage;
                }
                else
                    MyImage = ip.m_inputImage;

                DialogResult = DialogResult.OK;

                CleanupScratchFiles();
            }
            catch (Exception ex)
            {
                MyException = ex;
                DialogResult = DialogResult.Abort;
            }
            Close();
        }

        /// <summary>
        /// Marks the image unchanged, deletes scratch files and closes with Cancel.
        /// </summary>
        private void bCancel_Click(object sender, EventArgs e)
        {
            HasImageChanged = false;
            DialogResult = DialogResult.Cancel;
            CleanupScratchFiles();
            Close();
        }

        /// <summary>
        /// Keeps Bar1 5 pixels below the picture box and as wide as it.
        /// </summary>
        private void ImageEditorForm_Resize(object sender, EventArgs e)
        {
            Bar1.Top = PictureBox1.Top + PictureBox1.Height + 5;
            Bar1.Width = PictureBox1.Width;
        }

        /// <summary>
        /// Next and previous step one page from m_SelectedPage; SetPDFFile disables each button at
        /// its end of the document.
        /// </summary>
        private void btnNext_LinkClicked_1(object sender, LinkLabelLinkClickedEventArgs e)
        {
            SetPDFFile(m_SelectedPage + 1);
        }

        private void btnPrev_LinkClicked_1(object sender, LinkLabelLinkClickedEventArgs e)
        {
            SetPDFFile(m_SelectedPage - 1);
        }

        private void ImageEditorDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (ip != null)
            {
                var image = ip.m_inputImage;
            }
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            SetPDFFile(m_SelectedPage + 1);
        }

        private void btnPrev_Click(object sender, EventArgs e)
        {
            SetPDFFile(m_SelectedPage - 1);
        }

        private bool isActive;

        /// <summary>
        /// Only the first activation loads initialFileName; later ones just refresh the paste
        /// button and focus OK.
        /// </summary>
        private void ImageEditorDialog_Activated(object sender, EventArgs e)
        {
            if (!isActive)
            {
                isActive = true;
                if (!string.IsNullOrEmpty(initialFileName))
                {
                    SetFileByFileName(initialFileName);
                }
            }

            UpdatePasteMenu();
            bOK.Focus();
            bOK.Select();
        }

        private void btnBarPrev_Click(object sender, EventArgs e)
        {
            SetPDFFile(m_SelectedPage - 1);
        }

        private void btnNext_Click_1(object sender, EventArgs e)
        {
            SetPDFFile(m_SelectedPage + 1);
        }

        /// <summary>
        /// Renders the page the user picked; changes made by code while isUpdating is set are
        /// ignored.
        /// </summary>
        private void cmbPageSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!isUpdating)
                SetPDFFile(cmbPageSelection.ComboBoxEx.SelectedIndex);
        }

        /// <summary>
        /// Closes with OK and ImportAllPages set, so the caller imports every page instead of the
        /// page shown.
        /// </summary>
        private void btnAllPages_Click(object sender, EventArgs e)
        {
            try
            {
                _importAllPages = true;
                DialogResult = DialogResult.OK;
                CleanupScratchFiles();
            }
            catch (Exception ex)
            {
                MyException = ex;
                DialogResult = DialogResult.Abort;
            }
            Close();
        }

        /// <summary>
        /// Designer-created controls, built and wired in InitializeComponent.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private ButtonX bOK;
        private ButtonX bCancel;
        internal ButtonItem chkImageStretch;
        internal ButtonItem ButtonItem5;
        internal ButtonItem btnCrop;
        internal ButtonItem btnRotate2;
        internal ButtonItem btnRotate1;
        internal ButtonItem btnReset;
        internal ButtonItem btnPaste;
        internal ButtonItem btnCopy;
        internal ButtonItem btnCut;
        internal ButtonItem btnSaveAs;
        internal ButtonItem ButtonItem1;
        internal Bar Bar1;
        internal ButtonItem btnClear;
        internal PictureBox PictureBox1;
        internal MainMenu MainMenu1;
        internal ToolTip ToolTip1;
        internal Bar pagingBar;
        internal ButtonItem btnPrev;
        private ComboBoxItem cmbPageSelection;
        internal ButtonItem btnNext;
        internal Label lblFileName;
        internal ButtonItem buttonItem2;
        private Panel pagingPanel;
        private ButtonItem btnScale;
        private ButtonX btnAllPages;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls and wires their events. Most toolbar items start hidden, and
        /// OpenFromDialog decides which of them to show.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImageEditorDialog));
            bOK = new ButtonX();
            bCancel = new ButtonX();
            chkImageStretch = new ButtonItem();
            ButtonItem5 = new ButtonItem();
            btnCrop = new ButtonItem();
            btnRotate2 = new ButtonItem();
            btnRotate1 = new ButtonItem();
            btnReset = new ButtonItem();
            btnPaste = new ButtonItem();
            btnCopy = new ButtonItem();
            btnCut = new ButtonItem();
            btnSaveAs = new ButtonItem();
            ButtonItem1 = new ButtonItem();
            Bar1 = new Bar();
            btnClear = new ButtonItem();
            btnScale = new ButtonItem();
            PictureBox1 = new PictureBox();
            MainMenu1 = new MainMenu(components);
            ToolTip1 = new ToolTip(components);
            pagingBar = new Bar();
            btnPrev = new ButtonItem();
            cmbPageSelection = new ComboBoxItem();
            btnNext = new ButtonItem();
            lblFileName = new Label();
            buttonItem2 = new ButtonItem();
            pagingPanel = new Panel();
            btnAllPages = new ButtonX();
            ((System.ComponentModel.ISupportInitialize)Bar1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)PictureBox1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)pagingBar).BeginInit();
            pagingPanel.SuspendLayout();
            SuspendLayout();
            //
            // bOK
            //
            bOK.AccessibleRole = AccessibleRole.PushButton;
            bOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bOK.Location = new Point(674, 634);
            bOK.Margin = new Padding(4);
            bOK.Name = "bOK";
            bOK.Size = new Size(100, 36);
            bOK.Style = eDotNetBarStyle.StyleManagerControlled;
            bOK.TabIndex = 0;
            bOK.Text = "&OK";
            bOK.Click += bOK_Click;
            //
            // bCancel
            //
            bCancel.AccessibleRole = AccessibleRole.PushButton;
            bCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bCancel.DialogResult = DialogResult.Cancel;
            bCancel.Location = new Point(782, 634);
            bCancel.Margin = new Padding(4);
            bCancel.Name = "bCancel";
            bCancel.Size = new Size(100, 36);
            bCancel.Style = eDotNetBarStyle.StyleManagerControlled;
            bCancel.TabIndex = 40;
            bCancel.Text = "&Cancel";
            bCancel.Click += bCancel_Click;
            //
            // chkImageStretch
            //
            chkImageStretch.Name = "chkImageStretch";
            chkImageStretch.Text = "Stretch Image to Fit";
            chkImageStretch.Click += chkImageStretch_Click;
            //
            // ButtonItem5
            //
            ButtonItem5.AutoExpandOnClick = true;
            ButtonItem5.Image = (Image)resources.GetObject("ButtonItem5.Image");
            ButtonItem5.ItemAlignment = eItemAlignment.Far;
            ButtonItem5.Name = "ButtonItem5";
            ButtonItem5.SubItems.AddRange(new BaseItem[] { chkImageStretch });
            ButtonItem5.Tooltip = "Tools";
            ButtonItem5.Visible = false;
            //
            // btnCrop
            //
            btnCrop.BeginGroup = true;
            btnCrop.ButtonStyle = eButtonStyle.ImageAndText;
            btnCrop.Image = (Image)resources.GetObject("btnCrop.Image");
            btnCrop.Name = "btnCrop";
            btnCrop.Text = "Crop";
            btnCrop.Tooltip = "Select an area of the image to crop to";
            btnCrop.Visible = false;
            btnCrop.Click += btnCrop_Click;
            //
            // btnRotate2
            //
            btnRotate2.ButtonStyle = eButtonStyle.ImageAndText;
            btnRotate2.Image = (Image)resources.GetObject("btnRotate2.Image");
            btnRotate2.ItemAlignment = eItemAlignment.Far;
            btnRotate2.Name = "btnRotate2";
            btnRotate2.Text = "Rotate";
            btnRotate2.Tooltip = "Rotate 90 degrees";
            btnRotate2.Visible = false;
            btnRotate2.Click += btnRotate2_Click;
            //
            // btnRotate1
            //
            btnRotate1.BeginGroup = true;
            btnRotate1.Image = (Image)resources.GetObject("btnRotate1.Image");
            btnRotate1.ItemAlignment = eItemAlignment.Far;
            btnRotate1.Name = "btnRotate1";
            btnRotate1.Text = "Rotate";
            btnRotate1.Tooltip = "Rotate 90 degrees";
            btnRotate1.Visible = false;
            btnRotate1.Click += btnRotate1_Click;
            //
            // btnReset
            //
            btnReset.ButtonStyle = eButtonStyle.ImageAndText;
            btnReset.Enabled = false;
            btnReset.Image = (Image)resources.GetObject("btnReset.Image");
            btnReset.Name = "btnReset";
            btnReset.Text = "Reset";
            btnReset.Tooltip = "Reset to initial image";
            btnReset.Visible = false;
            btnReset.Click += btnReset_Click;
            //
            // btnPaste
            //
            btnPaste.Image = (Image)resources.GetObject("btnPaste.Image");
            btnPaste.Name = "btnPaste";
            btnPaste.Shortcuts.Add(eShortcut.CtrlV);
            btnPaste.Visible = false;
            btnPaste.Click += btnPaste_Click;
            //
            // btnCopy
            //
            btnCopy.Image = (Image)resources.GetObject("btnCopy.Image");
            btnCopy.Name = "btnCopy";
            btnCopy.Shortcuts.Add(eShortcut.CtrlC);
            btnCopy.Visible = false;
            btnCopy.Click += btnCopy_Click;
            //
            // btnCut
            //
            btnCut.BeginGroup = true;
            btnCut.Image = (Image)resources.GetObject("btnCut.Image");
            btnCut.Name = "btnCut";
            btnCut.Shortcuts.Add(eShortcut.CtrlX);
            btnCut.Visible = false;
            btnCut.Click += btnCut_Click;
            //
            // btnSaveAs
            //
            btnSaveAs.Image = (Image)resources.GetObject("btnSaveAs.Image");
            btnSaveAs.Name = "btnSaveAs";
            btnSaveAs.Shortcuts.Add(eShortcut.CtrlS);
            btnSaveAs.Text = "Save";
            btnSaveAs.Tooltip = "Save as...";
            btnSaveAs.Visible = false;
            btnSaveAs.Click += btnSaveAs_Click;
            //
            // ButtonItem1
            //
            ButtonItem1.ButtonStyle = eButtonStyle.ImageAndText;
            ButtonItem1.Image = (Image)resources.GetObject("ButtonItem1.Image");
            ButtonItem1.Name = "ButtonItem1";
            ButtonItem1.Shortcuts.Add(eShortcut.CtrlO);
            ButtonItem1.Text = "Open";
            ButtonItem1.Tooltip = "Open image or pdf file";
            ButtonItem1.Click += btnOpen;
            //
            // Bar1
            //
            Bar1.AntiAlias = true;
            Bar1.Dock = DockStyle.Top;
            Bar1.Font = new Font("Segoe UI", 9F);
            Bar1.IsMaximized = false;
            Bar1.Items.AddRange(new BaseItem[] { ButtonItem1, btnSaveAs, btnCut, btnCopy, btnPaste, btnClear, btnReset, btnCrop, ButtonItem5, btnScale, btnRotate1, btnRotate2 });
            Bar1.Location = new Point(0, 0);
            Bar1.Margin = new Padding(4);
            Bar1.Name = "Bar1";
            Bar1.Size = new Size(900, 29);
            Bar1.Stretch = true;
            Bar1.Style = eDotNetBarStyle.OfficeMobile2014;
            Bar1.TabIndex = 42;
            Bar1.TabStop = false;
            Bar1.Text = "Bar1";
            //
            // btnClear
            //
            btnClear.BeginGroup = true;
            btnClear.ButtonStyle = eButtonStyle.ImageAndText;
            btnClear.Image = (Image)resources.GetObject("btnClear.Image");
            btnClear.Name = "btnClear";
            btnClear.Text = "Clear";
            btnClear.Tooltip = "Clear image";
            btnClear.Visible = false;
            btnClear.Click += btnClear_Click_1;
            //
            // btnScale
            //
            btnScale.ItemAlignment = eItemAlignment.Far;
            btnScale.Name = "btnScale";
            btnScale.Text = "1/8\"";
            //
            // PictureBox1
            //
            PictureBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            PictureBox1.BackColor = Color.White;
            PictureBox1.BorderStyle = BorderStyle.FixedSingle;
            PictureBox1.Cursor = Cursors.Default;
            PictureBox1.ForeColor = Color.Black;
            PictureBox1.Location = new Point(16, 50);
            PictureBox1.Margin = new Padding(4);
            PictureBox1.Name = "PictureBox1";
            PictureBox1.Size = new Size(866, 559);
            PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;
            PictureBox1.TabIndex = 39;
            PictureBox1.TabStop = false;
            PictureBox1.MouseDown += PictureBox1_MouseDown;
            PictureBox1.MouseMove += PictureBox1_MouseMove;
            PictureBox1.MouseUp += PictureBox1_MouseUp;
            //
            // pagingBar
            //
            pagingBar.AccessibleDescription = "Bar1 (Bar1)";
            pagingBar.AccessibleName = "Bar1";
            pagingBar.AccessibleRole = AccessibleRole.ToolBar;
            pagingBar.AntiAlias = true;
            pagingBar.DockedBorderStyle = eBorderType.SingleLine;
            pagingBar.Font = new Font("Segoe UI", 9F);
            pagingBar.IsMaximized = false;
            pagingBar.Items.AddRange(new BaseItem[] { btnPrev, cmbPageSelection, btnNext });
            pagingBar.Location = new Point(0, 0);
            pagingBar.Margin = new Padding(0);
            pagingBar.Name = "pagingBar";
            pagingBar.PaddingBottom = 0;
            pagingBar.PaddingLeft = 5;
            pagingBar.PaddingRight = 5;
            pagingBar.PaddingTop = 0;
            pagingBar.RoundCorners = false;
            pagingBar.SingleLineColor = Color.Transparent;
            pagingBar.Size = new Size(507, 37);
            pagingBar.Stretch = true;
            pagingBar.Style = eDotNetBarStyle.OfficeMobile2014;
            pagingBar.TabIndex = 199;
            pagingBar.TabStop = false;
            //
            // btnPrev
            //
            btnPrev.CommandParameter = "rename";
            btnPrev.Image = (Image)resources.GetObject("btnPrev.Image");
            btnPrev.Name = "btnPrev";
            btnPrev.Tooltip = "Previous";
            btnPrev.Click += btnBarPrev_Click;
            //
            // cmbPageSelection
            //
            cmbPageSelection.ComboWidth = 220;
            cmbPageSelection.DropDownHeight = 150;
            cmbPageSelection.DropDownWidth = 150;
            cmbPageSelection.ItemHeight = 22;
            cmbPageSelection.Name = "cmbPageSelection";
            cmbPageSelection.SelectedIndexChanged += cmbPageSelection_SelectedIndexChanged;
            //
            // btnNext
            //
            btnNext.CommandParameter = "copy";
            btnNext.Image = (Image)resources.GetObject("btnNext.Image");
            btnNext.Name = "btnNext";
            btnNext.Tooltip = "Copy Design";
            btnNext.Click += btnNext_Click_1;
            //
            // lblFileName
            //
            lblFileName.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lblFileName.BackColor = Color.Transparent;
            lblFileName.ForeColor = Color.Black;
            lblFileName.Location = new Point(204, 615);
            lblFileName.Margin = new Padding(4, 0, 4, 0);
            lblFileName.Name = "lblFileName";
            lblFileName.Size = new Size(499, 29);
            lblFileName.TabIndex = 44;
            lblFileName.Text = "pages";
            lblFileName.TextAlign = ContentAlignment.TopCenter;
            //
            // buttonItem2
            //
            buttonItem2.CommandParameter = "copy";
            buttonItem2.Image = (Image)resources.GetObject("buttonItem2.Image");
            buttonItem2.Name = "buttonItem2";
            buttonItem2.Tooltip = "Copy Design";
            //
            // pagingPanel
            //
            pagingPanel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            pagingPanel.Controls.Add(pagingBar);
            pagingPanel.Location = new Point(7, 640);
            pagingPanel.Margin = new Padding(2);
            pagingPanel.Name = "pagingPanel";
            pagingPanel.Size = new Size(536, 39);
            pagingPanel.TabIndex = 200;
            pagingPanel.Visible = false;
            //
            // btnAllPages
            //
            btnAllPages.AccessibleRole = AccessibleRole.PushButton;
            btnAllPages.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnAllPages.Location = new Point(566, 634);
            btnAllPages.Margin = new Padding(4);
            btnAllPages.Name = "btnAllPages";
            btnAllPages.Size = new Size(100, 36);
            btnAllPages.Style = eDotNetBarStyle.StyleManagerControlled;
            btnAllPages.TabIndex = 201;
            btnAllPages.Text = "All Pages";
            btnAllPages.Tooltip = "Import all pages from the pdf into your project";
            btnAllPages.Click += btnAllPages_Click;
            //
            // ImageEditorDialog
            //
            AcceptButton = bOK;
            AutoScaleDimensions = new SizeF(8F, 20F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = bCancel;
            ClientSize = new Size(900, 678);
            Controls.Add(btnAllPages);
            Controls.Add(bOK);
            Controls.Add(bCancel);
            Controls.Add(lblFileName);
            Controls.Add(Bar1);
            Controls.Add(PictureBox1);
            Controls.Add(pagingPanel);
            DoubleBuffered = true;
            Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Margin = new Padding(4);
            MaximizeBox = false;
            Menu = MainMenu1;
            MinimizeBox = false;
            MinimumSize = new Size(750, 500);
            Name = "ImageEditorDialog";
            ShowIcon = false;
            SizeGripStyle = SizeGripStyle.Show;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Image";
            Activated += ImageEditorDialog_Activated;
            FormClosing += ImageEditorDialog_FormClosing;
            Load += ImageEditorDialog_Load;
            Resize += ImageEditorForm_Resize;
            ((System.ComponentModel.ISupportInitialize)Bar1).EndInit();
            ((System.ComponentModel.ISupportInitialize)PictureBox1).EndInit();
            ((System.ComponentModel.ISupportInitialize)pagingBar).EndInit();
            pagingPanel.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
