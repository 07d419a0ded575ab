/*
 * Shows a modal dialog that picks one image from an image file, a PDF page or the clipboard,
 * displays it, and offers simple edits. A caller opens it through OpenFromDialog, which loads the
 * working image from a starting image, a file name or a file browser, keeps a copy for Reset, then
 * shows the form and returns whether OK was pressed. The working image lives in the ImagingUtility
 * held in ip. Loading, pasting, cropping and rotating replace or change that image, then call
 * MakeThumbnail to redraw the picture box, which in turn calls EnableMenus to update the toolbar.
 * PDFs are rendered one page at a time through a Pdf2Image object, or through a PDFFile object
 * when that fails, with the zero-based page index kept in m_SelectedPage.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using O2S.Components.PDFRender4NET;


namespace CYRINO.Imaging
{
	/// <summary>
	///     This dialog box displays an image and presents editing tools such as cut, copy. It also allows for the image
    ///     to be loaded from an image file or a PDF file.
    /// 
    ///     Usage: Call OpenFromDialog with the appropriate parameters.
	/// </summary>
	public class ImageEditorDialog : DevComponents.DotNetBar.Metro.MetroForm
    {
        #region Declarations

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.LinkLabel btnNext;
        internal System.Windows.Forms.LinkLabel btnPrev;
        private DevComponents.DotNetBar.ButtonX bOK;
        private DevComponents.DotNetBar.ButtonX bCancel;
        internal DevComponents.DotNetBar.ButtonItem chkImageStretch;
        internal DevComponents.DotNetBar.ButtonItem ButtonItem5;
        internal DevComponents.DotNetBar.ButtonItem btnCrop;
        internal DevComponents.DotNetBar.ButtonItem btnRotate2;
        internal DevComponents.DotNetBar.ButtonItem btnRotate1;
        internal System.Windows.Forms.Label lblFileName;
        internal DevComponents.DotNetBar.ButtonItem btnReset;
        internal DevComponents.DotNetBar.ButtonItem btnPaste;
        internal DevComponents.DotNetBar.ButtonItem btnCopy;
        internal DevComponents.DotNetBar.ButtonItem btnCut;
        internal DevComponents.DotNetBar.ButtonItem btnSaveAs;
        internal DevComponents.DotNetBar.ButtonItem ButtonItem1;
        internal DevComponents.DotNetBar.Bar Bar1;
        internal DevComponents.DotNetBar.ButtonItem btnClear;
        internal System.Windows.Forms.PictureBox PictureBox1;
        internal System.Windows.Forms.MainMenu MainMenu1;

        /// <summary>
        /// Holds the working image in m_inputImage. Loading, pasting and Reset replace this whole
        /// object rather than changing it, so a reference taken earlier through ImageDetails can
        /// point at an object the dialog no longer uses.
        /// </summary>
        private ImagingUtility ip = new ImagingUtility();

        private readonly string m_Caption = "Import Image";
        public ImagingUtility.ImagePixelFormats ImageType;
        internal System.Windows.Forms.ToolTip ToolTip1;
        /// <summary>
        /// At most one of OS2PDF and GWPDF is set while a PDF is open. SetPDFFile renders through
        /// GWPDF when it is not null and otherwise through OS2PDF.
        /// </summary>
        private O2S.Components.PDFRender4NET.PDFFile OS2PDF;
        private Cyotek.GhostScript.PdfConversion.Pdf2Image GWPDF;
        /// <summary>
        /// Total pages in the open PDF. SetPDFFile uses it to enable Next and to build the "Page n
        /// of m" label.
        /// </summary>
        private int m_pageCount;
        private int m_SelectedPage;
        public string LastPath;
        public string m_MyFileName;
        public string initialFileName;
        /// <summary>
        /// Zero-based page index. SetFileByFileName and SetPDFFile both update it.
        /// </summary>
        public int m_MyPageNumber;
        public int PageCount;
        private bool m_BrowseFirst;
        private bool m_isPDF;
        private bool m_HasChanged;
        private bool m_Selecting;
        private bool isCropping;
        /// <summary>
        /// The image actually shown in the picture box: a scaled thumbnail, or the working image
        /// itself when it already fits. CropImage divides by its size to map screen pixels back to
        /// image pixels.
        /// </summary>
        private Image myThumb;
        private Label lblError;
        public Image initialImage;
        /// <summary>
        /// The current selection rectangle in picture-box client coordinates. A cropWidth of 0
        /// means there is no selection.
        /// </summary>
        private int cropX;
        private int cropY;
        private int cropWidth;
        private int cropHeight;
        /// <summary>
        /// The point where the left button went down. Each mouse move rebuilds the rectangle from
        /// this anchor, so dragging in any direction works.
        /// </summary>
        private int oCropX;
        private int oCropY;
        private Color imageBorderColor = Color.FromArgb(181, 181, 181);
        public int cropPenSize = 1;
        public Color cropPenColor = Color.Black;
        /// <summary>
        /// DPI used to render PDF pages. It is also shown in lblError after each load.
        /// </summary>
        public int resolution = 96;
        public Pen cropPen;
        public Color cropPenColor2 = Color.Wheat;
        public Pen cropPen2;
        public DashStyle cropDashStyle;

        #endregion Declarations

        public ImageEditorDialog()
        {
            InitializeComponent();
        }

        #region Properties

        /// <summary>
        /// Setting true enables Reset; setting false disables it. Every load, edit and clear sets
        /// it to true, and Cancel sets it to false.
        /// </summary>
        public bool HasImageChanged
        {
            get { return this.m_HasChanged; }
            set
            {
                this.m_HasChanged = value;
                if (value == true)
                {
                    this.Text = this.m_Caption;
                }
                else
                {
                    this.Text = this.m_Caption + "*";
                }
                this.btnReset.Enabled = value;
            }
        }

        /// <summary>
        /// Class that provides low level image functionality
        /// </summary>
        public ImagingUtility ImageDetails
        {
            get { return this.ip; }
            set { this.ip = value; }
        }

        /// <summary>
        /// Flag if image input is a PDF file
        /// </summary>
        public bool IsPDF
        {
            get { return this.m_isPDF; }
            set { this.m_isPDF = value; }
        }


        /// <summary>
        /// First parameter when calling OpenFromDialog.
        /// If TRUE, open a dialog box for the user to choose a file.
        /// If FALSE, load current image.
        /// </summary>
        public bool BrowseFirst
        {
            get { return this.m_BrowseFirst; }
            set { this.m_BrowseFirst = value; }
        }

        /// <summary>
        /// Image source
        /// </summary>
        public Image MyImage
        {
            // Reads and writes the ImagingUtility's image directly, so setting it skips
            // MakeThumbnail and EnableMenus; the display only updates on the next redraw.
            get { return this.ip.m_inputImage; }
            set { this.ip.m_inputImage = value; }
        }

        
        public Image GetImage()
        {
            return this.ip.m_inputImage;
        }
        
        /// <summary>
        /// image or pdf file name
        /// </summary>
        public string MyFileName
        {
            get { return this.m_MyFileName; }
            set { this.m_MyFileName = value; }
        }

        /// <summary>
        /// If the source is a pdf, this is the selected page number
        /// </summary>
        public int SelectedPage
        {
            get { return this.m_SelectedPage; }
            set { this.m_SelectedPage = value; }
        }

        /// <summary>
        /// Flag whether to display the image stretched to the image window
        /// </summary>
        public bool StretchImage
        {
            // The stretch mode is the toolbar item's checked state itself, so setting this
            // property takes effect only the next time MakeThumbnail runs.
            get { return this.chkImageStretch.Checked; }
            set { this.chkImageStretch.Checked = value; }
        }
        
        #endregion Properties

        #region Utility and Private Functions
        
        private void frmDialog_Load(System.Object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Checks the clipboard for content that can be pasted
        /// </summary>
        private void UpdatePasteMenu()
        {
            //check if paste is usable, always true but error on the clipboard
            try
            {
                // Paste is enabled only when the clipboard holds something readable as a Bitmap.
                // Any clipboard error, such as another process holding the clipboard, disables it.
                System.Windows.Forms.IDataObject pasteData = System.Windows.Forms.Clipboard.GetDataObject();
                
                bool NetSupportType = pasteData.GetDataPresent(typeof(Bitmap));
                this.btnPaste.Enabled = NetSupportType;
            }
            catch (Exception)
            {
                this.btnPaste.Enabled = false;
            }
        }

        /// <summary>
        /// Open a OpenFileDialog
        /// </summary>
        private bool OpenFile()
        {
            // Reuses the folder of the last loaded file and passes an empty type string, which
            // selects the combined image-and-PDF filter.
            return OpenFromDialog_Internal(this, this.LastPath, "");
        }

        /// <summary>
        ///     Open this as a dialog box and allow the user to choose an image file. 
        ///     This is for just plain image files.
        /// </summary>
        public bool OpenFromDialog(IWin32Window owner, Image StartingImage, string StartingFileName, string InitialDirectory, bool BrowseForFileFirst, string FileTypeString)
        {
            // Uses 96 DPI, keeps all edit tools visible, and starts at the first PDF page.
            return OpenFromDialog(owner, StartingImage, StartingFileName, InitialDirectory, BrowseForFileFirst, FileTypeString, 96, false, 0);
        }

        /// <summary>
        ///     Open this as a dialog box and allow the user to choose an image file
        ///     This is for just plain image files
        /// </summary>
        public bool OpenFromDialog(IWin32Window owner, Image StartingImage, string StartingFileName, string InitialDirectory, bool BrowseForFileFirst, string FileTypeString, int pdfResolution, bool hideUI, int PDFPageNumber)   
        {
            // hideUI hides only crop, rotate, reset and clear. Open, save, cut, copy and paste
            // stay visible.
            this.btnCrop.Visible = !hideUI;
            this.btnRotate1.Visible = !hideUI;
            this.btnRotate2.Visible = !hideUI;
            this.btnReset.Visible = !hideUI;
            this.btnClear.Visible = !hideUI;

            m_MyPageNumber = PDFPageNumber;

            this.initialImage = StartingImage;

            EnableMenus();
            this.btnNext.Visible = false;
            this.btnPrev.Visible = false;
            this.lblFileName.Text = "";
            this.resolution = pdfResolution;

            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;

            // Starts from an empty utility so nothing from an earlier use of this form carries
            // over. The sources are tried in order: a starting image first, then a non-empty file
            // name, then the file browser only when both are absent.
            ip = new ImagingUtility();
            if (StartingImage != null)
            {
                this.ip = new ImagingUtility(StartingImage);
                this.MakeThumbnail();
            }
            else if (StartingFileName != null && StartingFileName != "")
            {
                this.SetFileByFileName(StartingFileName, PDFPageNumber);
            }
            else if (BrowseForFileFirst)
            {
                // Returns false before the form is shown when the user cancels the file browser.
                // The dialog is never displayed in that case.
                if (OpenFromDialog_Internal(owner, InitialDirectory, FileTypeString) == false)
                {
                    //user cancelled from browse
                    return false;
                }
            }

            // Records the loaded image as the Reset baseline. Any failure is reported in a message
            // box and the dialog still opens.
            try
            {
                this.SetInitialImage();
            }
            catch (Exception ex)
            {
                MessageBox.Show("1. " + ex.Message);
            }

            DialogResult result = ShowDialog(); //note, this will call activated event if the form is hidden
           
            // back to the caller
            PDFPageNumber = m_MyPageNumber;
            // OK from bOK_Click gives true. Cancel or closing the window gives false.
            return (result == DialogResult.OK);
        }
        
        private bool OpenFromDialog_Internal(IWin32Window owner, string InitialDirectory, string FileTypeString)
        {
            // let user choose a new image and display it
			OpenFileDialog dlgTeldeno = new OpenFileDialog();

            // An empty folder falls back to the user's Personal folder.
            if (InitialDirectory == "")
                InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);

            dlgTeldeno.Multiselect = false;
            dlgTeldeno.InitialDirectory = InitialDirectory;
            dlgTeldeno.AddExtension = true;

            string ftype = "";
            // A null type string makes ToLower throw. The catch leaves ftype empty, which picks
            // the default filter. Matching ignores case, so "PDF" selects the PDF filter.
            try
            {
                ftype = FileTypeString.ToLower();
            }
            catch (Exception)
            {
            }

            switch (ftype)
            {
                
                case "image":
                    dlgTeldeno.Filter = "Image Files (*.png, *.gif, *.jpg, *.bmp, *.tiff, *.wmf, *.emf)|*.png;*.gif;*.jpg;*.bmp;*.tiff;*.wmf;*.emf";
                    dlgTeldeno.Title = "Select Image File...";
                    break;
                case "pdf":
                    dlgTeldeno.Filter = "Image Files (*.pdf)|*.pdf";
                    dlgTeldeno.Title = "Select PDF File...";
                    break;
                default:
                    dlgTeldeno.Filter = "Image Files (*.pdf, *.png, *.gif, *.jpg, *.bmp, *.tiff, *.wmf, *.emf)|*.pdf;*.png;*.gif;*.jpg;*.bmp;*.tiff;*.wmf;*.emf";
                    dlgTeldeno.Title = "Select Image or PDF File...";
                    break;
            }

            // Only a confirmed choice loads a file. The menu refresh and caption reset below run
            // on cancel too.
            bool retVal = (dlgTeldeno.ShowDialog(owner) == DialogResult.OK);
            if (retVal)
                SetFileByFileName(dlgTeldeno.FileName);

		    try
		    {
			    EnableMenus();
			    Loading(false, "");
		    }
		    catch (Exception ex)
		    {
			    // Any error from refreshing the menus or the caption is thrown again with a
			    // "Cannot open image." prefix, so the caller sees one message.
			    throw new Exception("Cannot open image. " + ex.Message);
		    }
            return retVal;
        }


        public bool SetFileByFileName(string FileName)
        {
            // Loads page 0 when the file turns out to be a PDF.
            return SetFileByFileName(FileName, 0);
        }
        
        public bool SetFileByFileName(string FileName, int pageNumber)
        {

            // Marks the image as changed, which enables Reset. This happens before the file is
            // read, so it applies even if loading then fails.
            Loading(true, "Loading file...");
            LastPath = System.IO.Path.GetDirectoryName(FileName);
            this.initialFileName = FileName;

            this.MyFileName = FileName;
            this.HasImageChanged = true;

			this.lblFileName.Text = System.IO.Path.GetFileName(this.MyFileName);

			// Drops both renderers from any earlier document, so SetPDFFile cannot render pages
			// from the previous file.
			this.OS2PDF = null;
		    this.GWPDF = null;

		    if (this.MyFileName != null)
		    {
			    // The PDF decision rests only on the file's extension, matched without regard to
			    // case. Next and Previous are shown only for PDFs.
			    this.IsPDF = this.MyFileName.ToLower().EndsWith(".pdf");
			    this.btnNext.Visible = this.IsPDF;
			    this.btnPrev.Visible = this.IsPDF;
			    
                if (this.IsPDF)
			    {
				    try
				    {
                        // use the GsDll to load it
                        GWPDF = new Cyotek.GhostScript.PdfConversion.Pdf2Image(this.MyFileName);
                        m_pageCount = GWPDF.PageCount;
                        ip.m_inputImage = GWPDF.GetImage(1);
                        if (m_pageCount == 0)
                            throw new Exception("Try OS2 pdf engine");

                    }
                    catch (Exception)
                    {
                        GWPDF = null;
                        // use the OS2, its free
                        this.OS2PDF = O2S.Components.PDFRender4NET.PDFFile.Open(MyFileName);
                        OS2PDF.SerialNumber = "YOUR-PDFRENDER4NET-SERIAL-NUMBER";
                        this.m_pageCount = OS2PDF.PageCount;
                    }

                    // pageNumber is zero-based. SetPDFFile renders it, sets the Next and Previous
                    // buttons and takes the Reset snapshot.
                    this.m_MyPageNumber = pageNumber;
                    this.SetPDFFile(pageNumber);
				    
                }
			    else
			    {
				    // A non-PDF file is loaded straight into a new ImagingUtility.
				    this.ip = new ImagingUtility(FileName);
				    this.MakeThumbnail();
			    }
                SetInitialImage();
		    }

		    // Returns true whenever no exception escapes, whether or not a file name was given.
		    return true;
	    }

        /// <summary>
        /// Set an image that is used for reset and cancel
        /// </summary>
        public void SetInitialImage()
        {
            try
            {
                // Clones the image so that later crops and rotations of the working image do not
                // change the Reset image. When there is no image the clone fails, the error is
                // ignored, and the previous baseline stays.
                this.initialImage = (Image)this.ip.m_inputImage.Clone();
            }
            catch (Exception ex)
            {
            }

            this.lblError.Text =  this.resolution.ToString() + " DPI";
            // Any crop selection made on the previous image is discarded, because its coordinates
            // no longer apply.
            this.cropWidth = 0;  //disable crop

        }

        private void SetPDFFile(int page)
        {
            Cursor = Cursors.WaitCursor;
            Loading(true, "Rendering page");

            // enable disable prev and next buttons
            this.btnPrev.Enabled = (page > 0);
            this.btnNext.Enabled = (page < this.m_pageCount - 1);

            int srcCase = 0;
            // Lets the wait cursor and caption repaint before a possibly slow render.
            System.Windows.Forms.Application.DoEvents();

            try
            {
                if (GWPDF != null)
                {
                    GWPDF.Settings.Dpi = resolution;
                    // Pdf2Image counts pages from 1, so page + 1 is passed. PDFFile below takes
                    // the zero-based index directly.
                    ip.m_inputImage = GWPDF.GetImage(page + 1);
                }
                else
                {
                    ip.m_inputImage = OS2PDF.GetPageImage(page, resolution); //resolution (96 normally)
                }
                // srcCase in the error message tells whether the render failed (0) or the
                // thumbnail step after it failed (4).
                srcCase = 4;
                MakeThumbnail();
            }

            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + " src: " + Convert.ToString(srcCase));
            }

            this.HasImageChanged = true;
            this.m_MyPageNumber = page;

            SetInitialImage();

            // Shows the page 1-based, for example "file.pdf, Page: 3 of 5" for index 2.
            this.lblFileName.Text = System.IO.Path.GetFileName(MyFileName) + ", Page: " + Convert.ToString(page + 1) + " of " + this.m_pageCount;
            this.m_SelectedPage = page;

            Loading(false, "");
            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Make a thumbnail and set the Picture Box's image
        /// </summary>
        public void MakeThumbnail()
        {
            // With no image this returns early and leaves the picture box and the menus as they
            // were.
            this.lblError.Text = "";
            if (!ip.HasImage)
            {
                return;
            }


            int UsingSource = 0;
            try
            {
                // create the thumbnail
                if (chkImageStretch.Checked)
                {
                    // Stretch Image to PictureBox
                    UsingSource = 1;
                    myThumb = this.ip.CreateThumbNail(PictureBox1.Width, PictureBox1.Height);
                }
                else if (ip.Width > PictureBox1.Width | ip.Height > PictureBox1.Height)
                {
                    //Scale to smallest dimension, either width or height, then take middle
                    UsingSource = 2;

                    myThumb = ip.CreateThumbNail(PictureBox1.Width, PictureBox1.Height);
                }
                else
                {
                    UsingSource = 3;
                    myThumb = ip.m_inputImage;
                }
                UsingSource = 4;

                // CenterImage centers the image in the box; CropImage's offset math depends on
                // this.
                PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;
                PictureBox1.Image = myThumb;
            }
            catch (Exception ex)
            {
                // The number in the message tells which branch failed: 1 stretch, 2 shrink, 3
                // direct, 4 display.
                this.lblError.Text = "Cannot create thumbnail (" + UsingSource + "). " + ex.Message;
            }

            EnableMenus();
        }

        /// <summary>
        /// Reset and Paste are not handled here. Reset follows HasImageChanged and Paste follows
        /// UpdatePasteMenu.
        /// </summary>
        private void EnableMenus()
        {

            bool hasImage = false;

            try
            {
                hasImage = (ip.m_inputImage != null);
            }
            catch (Exception ex)
            {
                hasImage = false;
            }

            this.btnCut.Enabled = hasImage;
            this.btnCopy.Enabled = hasImage;
            this.btnClear.Enabled = hasImage;
            this.btnSaveAs.Enabled = hasImage;
            this.btnRotate1.Enabled = hasImage;
            this.btnRotate2.Enabled = hasImage;
            this.btnCrop.Enabled = hasImage;
        }

        /// <summary>
        ///     Crop an image
        /// </summary>
        private void CropImage()
        {
            // A selection counts only when it has both a width and a height.
            if ((this.cropWidth == 0) | (this.cropHeight == 0))
            {
                MessageBox.Show("Select an area of the image, then crop.", "Crop");
                return;
            }

            if (this.cropWidth < 20 && this.cropHeight < 20)
            {
                MessageBox.Show("Crop area must be greater than 20 pixels.", "Crop");
                return;
            }

            // The thumbnail is centered, so its top-left corner is offset by half the spare space.
            // Example: box 581x436, thumbnail 400x300 gives imageleft = Convert.ToInt32(90.5) =
            // 90, since it rounds halves to even, and imagetop = 68.
            int imageleft = Convert.ToInt32(((float)PictureBox1.Width - (float)myThumb.Width) / 2);
            int imagetop = Convert.ToInt32(((float)PictureBox1.Height - (float)myThumb.Height) / 2);

            // Scales from the thumbnail back to the image. Example: an 800x600 image shown as
            // 400x300 gives a factor of 2. With cropX = 110, x = 2 * (110 - 90) = 40. A cropWidth
            // of 50 becomes a width of 100.
            int x = Convert.ToInt32(((float)ip.m_inputImage.Width / (float)myThumb.Width) * ((float)cropX - (float)imageleft));
            int y = Convert.ToInt32(((float)ip.m_inputImage.Height / (float)myThumb.Height) * ((float)cropY - (float)imagetop));
            int width = Convert.ToInt32(((float)ip.m_inputImage.Width / (float)myThumb.Width) * (float)cropWidth);
            int height = Convert.ToInt32(((float)ip.m_inputImage.Height / (float)myThumb.Height) * (float)cropHeight);

            // The cropped area is drawn into a new bitmap of exactly that size, and the new bitmap
            // then replaces the working image.
            Bitmap OutputBitmap = new Bitmap(width, height);
            Graphics gRender = Graphics.FromImage(OutputBitmap);
            gRender.DrawImage(ip.m_inputImage, new Rectangle(0,0,width,height), x,y, width, height, GraphicsUnit.Pixel);
            gRender.Dispose();

            ip.m_inputImage = OutputBitmap;
            MakeThumbnail();
            this.HasImageChanged = true;
        }
        
        private void frmDialog_Activated(object sender, EventArgs e)
        {
            // Refreshes Paste, since the clipboard may have changed while the dialog was inactive,
            // and moves focus to OK.
            UpdatePasteMenu();
            this.PictureBox1.BackColor = Color.WhiteSmoke;
            try
            {
                // give focus to OK button
                bOK.Focus();
                bOK.Select();
            }
            catch (Exception ex)
            {
            }
        }

        private void CopyFromClipboard()
        {
            IDataObject iData = null;

            iData = System.Windows.Forms.Clipboard.GetDataObject();

            // Clipboard data that is not a bitmap is ignored. The pasted bitmap has no file, so
            // the file name is cleared, and it becomes the new Reset baseline.
            if (iData.GetDataPresent(typeof(System.Drawing.Bitmap)))
            {
                Bitmap NewImage = (Bitmap)iData.GetData(typeof(System.Drawing.Bitmap));
                MyFileName = "";
                ip = new ImagingUtility(NewImage);
                MakeThumbnail();
                this.HasImageChanged = true;
                SetInitialImage();
            }
        }

        private void PictureBox1_MouseUp(object sender, MouseEventArgs e)
        {
            m_Selecting = false;

            // Releasing the button crops at once when the selection is larger than 5 pixels both
            // ways. Crop mode is then turned off and the selection is cleared.
            if (cropWidth > 5 && cropHeight > 5)
            {
                CropImage();
                this.cropWidth = 0;
                this.isCropping = false;
                btnCrop.Checked = this.isCropping;
            }
        }

        private void PictureBox1_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                if (e.Button == MouseButtons.Left)
                {
                    // Sets both the rectangle origin and the fixed anchor to the press point.
                    cropX = e.X;
                    cropY = e.Y;

                    oCropX = e.X;
                    oCropY = e.Y;

                    // With a pen width of 1 this gives 4-pixel dashes and 4-pixel gaps. The second
                    // pen is shifted by 4, so its dashes fill the first pen's gaps, giving an
                    // alternating two-color outline that stays visible on light and dark images.
                    float[] spacing = new float[] { 4, 4 };

                    cropPen = new Pen(this.cropPenColor, this.cropPenSize);
                    cropPen.DashStyle = DashStyle.Dash;
                    cropPen.DashPattern = spacing;

                    cropPen2 = new Pen(this.cropPenColor2, this.cropPenSize);
                    cropPen2.DashStyle = DashStyle.Dash;
                    cropPen2.DashPattern = spacing;
                    cropPen2.DashOffset = 4;
                }

                PictureBox1.Refresh();
            }
            catch (Exception ex)
            {
            }
        }

        private void PictureBox1_MouseMove(object sender, MouseEventArgs e)
        {
            //changes the mouse icon to indicate cropping when hovering over the picture box

            try
            {
                // The cursor follows crop mode whether or not a button is down.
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

                if (e.Button == MouseButtons.Left)
                {
                    if (isCropping)
                    {
                        // No redraw is done when the pointer sits exactly on the current
                        // bottom-right corner.
                        if (e.X - cropX == cropWidth && e.Y - cropY == cropHeight)
                        {
                        }
                        else
                        {
                            // The refresh erases the previous rectangle first; the new one is
                            // drawn straight onto the control and is not repainted.
                            PictureBox1.Refresh();

                            // nested If's so we can track direction of drag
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


                            PictureBox1.CreateGraphics().DrawRectangle(cropPen, cropX, cropY, cropWidth, cropHeight);
                            PictureBox1.CreateGraphics().DrawRectangle(cropPen2, cropX, cropY, cropWidth, cropHeight);

                        }
                    }
                }
                System.GC.Collect();

            }
            catch (Exception ex)
            {
            }

        }

        private void PictureBox1_Paint(object sender, PaintEventArgs e)
        {
            try
            {
                // Draws the border one pixel inside the control's width and height so the right
                // and bottom edges stay visible.
                Rectangle outerRectangle = new Rectangle(0, 0, PictureBox1.Width - 1, PictureBox1.Height - 1);
                System.Drawing.Graphics g = e.Graphics;
                g.DrawRectangle(new Pen(imageBorderColor, 1), outerRectangle);
                
            }
            catch (Exception ex)
            {
            }
        }

        private void SaveFileAs()
        {
            try
            {
                if (PictureBox1.Image == null)
                {
                    return;
                }
                SaveFileDialog dlgTeldeno = new SaveFileDialog();
                dlgTeldeno.Filter = "Image Files (*.png, *.gif, *.jpg, *.bmp)|*.png;*.gif;*.jpg;*.bmp";
                if (dlgTeldeno.ShowDialog() == DialogResult.OK)
                {
                    // Chooses the format from the end of the chosen file name. Any name not ending
                    // in bmp, gif or png is saved as JPEG.
                    if (dlgTeldeno.FileName.EndsWith("bmp"))
                    {
                        // What is saved is the full-size working image, not the displayed
                        // thumbnail.
                        ip.m_inputImage.Save(dlgTeldeno.FileName, System.Drawing.Imaging.ImageFormat.Bmp);
                    }
                    else if (dlgTeldeno.FileName.EndsWith("gif"))
                    {
                        ip.m_inputImage.Save(dlgTeldeno.FileName, System.Drawing.Imaging.ImageFormat.Gif);
                    }
                    else if (dlgTeldeno.FileName.EndsWith("png"))

                    {
                        ip.m_inputImage.Save(dlgTeldeno.FileName, System.Drawing.Imaging.ImageFormat.Png);
                    }
                    else
                    {
                        ip.m_inputImage.Save(dlgTeldeno.FileName, System.Drawing.Imaging.ImageFormat.Jpeg);
                    }

					dlgTeldeno.Dispose();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Cannot Save. " + ex.Message, " Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion Utility And Private Functions

        #region Events

        private void bBrowse1_Click(object sender, EventArgs e)
        {
            OpenFile();
        }

        /// <summary>
        /// DoEvents lets the new caption and cursor show before the caller starts a long step.
        /// </summary>
        private void Loading(bool isloading, string caption)
        {
            if (isloading)
            {
                this.Text = m_Caption + " - " + caption + "...";
                this.Cursor = Cursors.WaitCursor;
            }
            else
            {
                this.Text = this.m_Caption;
                this.Cursor = Cursors.Default;
            }
            System.Windows.Forms.Application.DoEvents();
        }

        private void mClear_Click(object sender, EventArgs e)
		{
			#region Menu clear Event

			// Clearing keeps initialImage, so Reset, which HasImageChanged enables here, can bring
			// back the image that was cleared.
			this.MyFileName = "";
			this.PictureBox1.Image = null;
			this.ip.m_inputImage = null;
			EnableMenus();

			this.HasImageChanged = true;

			#endregion Menu Clear Event
		}


		private void btnClear_Click(System.Object sender, EventArgs e)
		{
            mClear_Click(null, null);
        }

		private void btnOpen(System.Object sender, EventArgs e)
		{
            OpenFile();
        }

		private void btnSaveAs_Click(System.Object sender, EventArgs e)
		{
            SaveFileAs();
        }

		private void btnCut_Click(object sender, EventArgs e)
		{
			//copy to clipboard
			try
			{
				// Places the working image on the clipboard and refreshes Paste. The image stays
				// in the editor.
				System.Windows.Forms.Clipboard.SetDataObject(this.ip.m_inputImage);
				UpdatePasteMenu();

				this.HasImageChanged = true;
			}
			catch (Exception ex)
			{
			}

		}

		private void btnCopy_Click(System.Object sender, EventArgs e)
		{
			//copy to clipboard
			try
			{
                System.Windows.Forms.Clipboard.SetDataObject(this.ip.m_inputImage);
				UpdatePasteMenu();
			}
			catch (Exception ex)
			{
			}

		}

		private void btnPaste_Click(System.Object sender, EventArgs e)
		{
            CopyFromClipboard();
        }
		
        #endregion Events

		#region Event Handlers for Cut Copy Etc.

		/// <summary>
		/// Does the same as mClear_Click: it drops the file name, the displayed image and the
		/// working image, then updates the menus.
		/// </summary>
		private void btnClear_Click_1(object sender, EventArgs e)
		{
			//do clear
			this.MyFileName = "";
			this.PictureBox1.Image = null;
			this.ip.m_inputImage = null;
			EnableMenus();

			this.HasImageChanged = true;
        }

		private void btnCrop_Click(System.Object sender, EventArgs e)
		{
            // Only turns crop mode on or off. The drag handlers do the selecting and cropping.
            this.isCropping = !this.isCropping;
            btnCrop.Checked = this.isCropping;
        }

		private void btnRotate1_Click(System.Object sender, EventArgs e)
		{
			try
			{
				// Rotates the working image, redraws the thumbnail and marks the image as changed.
				// A failure is shown in a message box.
				ip.Rotate("90");
                MakeThumbnail();
                this.HasImageChanged = true;
			}
			catch (Exception ex)
			{
				MessageBox.Show("Cannot rotate. " + ex.Message);
			}
        }

		private void btnRotate2_Click(System.Object sender, EventArgs e)
		{
			try
			{
				ip.Rotate("270");
                MakeThumbnail();
                this.HasImageChanged = true;
			}
			catch (Exception ex)
			{
				MessageBox.Show("Cannot rotate. " + ex.Message);
			}
        }

		private void btnReset_Click(System.Object sender, EventArgs e)
		{
            //go back to startup image

            if (this.initialImage != null)
            {
                this.MyFileName = this.initialFileName;
                this.ip = new ImagingUtility(this.initialImage);
                MakeThumbnail();
                this.HasImageChanged = true;
                btnReset.Enabled = false;
            }
        }

		private void chkImageStretch_Click(System.Object sender, EventArgs e)
		{
			// Flips the checked state by hand and rebuilds the thumbnail so the new stretch mode
			// shows at once.
			this.chkImageStretch.Checked = !this.chkImageStretch.Checked;
			this.MakeThumbnail();
		}

		private void bOK_Click(System.Object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
        }

		private void bCancel_Click(System.Object sender, EventArgs e)
		{
			// Clears the changed flag before closing, so after Cancel HasImageChanged reads false.
			this.HasImageChanged = false;
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

        #endregion Event Handlers for Cut Copy Etc.

        private void ImageEditorForm_Resize(object sender, EventArgs e)
        {
            //adjust size of the tool bar
            Bar1.Top = PictureBox1.Top + PictureBox1.Height + 5;
            Bar1.Width = PictureBox1.Width;
        }

        private void btnNext_LinkClicked_1(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Relies on SetPDFFile having set m_SelectedPage. Next and Previous are disabled at
            // the ends, which keeps the index in range.
            this.SetPDFFile(this.m_SelectedPage + 1);
        }

        private void btnPrev_LinkClicked_1(object sender, LinkLabelLinkClickedEventArgs e)
        {
            this.SetPDFFile(this.m_SelectedPage - 1);
        }

        private void ImageEditorDialog_FormClosing(object sender, FormClosingEventArgs e)
        {

        }
            /// <summary>
            /// Clean up any resources being used.
            /// </summary>
            protected override void Dispose(bool disposing)
        {
            // Frees only the designer container's components. Pens, thumbnails and PDF renderers
            // are not disposed here.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// The picture box is anchored on all four sides, so resizing the form changes the size
        /// that MakeThumbnail and CropImage read. The mouse handlers, OK, Cancel and toolbar clicks
        /// are all wired here.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CYRINO.Imaging.ImageEditorDialog));
            this.btnNext = new System.Windows.Forms.LinkLabel();
            this.btnPrev = new System.Windows.Forms.LinkLabel();
            this.bOK = new DevComponents.DotNetBar.ButtonX();
            this.bCancel = new DevComponents.DotNetBar.ButtonX();
            this.chkImageStretch = new DevComponents.DotNetBar.ButtonItem();
            this.ButtonItem5 = new DevComponents.DotNetBar.ButtonItem();
            this.btnCrop = new DevComponents.DotNetBar.ButtonItem();
            this.btnRotate2 = new DevComponents.DotNetBar.ButtonItem();
            this.btnRotate1 = new DevComponents.DotNetBar.ButtonItem();
            this.lblFileName = new System.Windows.Forms.Label();
            this.btnReset = new DevComponents.DotNetBar.ButtonItem();
            this.btnPaste = new DevComponents.DotNetBar.ButtonItem();
            this.btnCopy = new DevComponents.DotNetBar.ButtonItem();
            this.btnCut = new DevComponents.DotNetBar.ButtonItem();
            this.btnSaveAs = new DevComponents.DotNetBar.ButtonItem();
            this.ButtonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.Bar1 = new DevComponents.DotNetBar.Bar();
            this.btnClear = new DevComponents.DotNetBar.ButtonItem();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.MainMenu1 = new System.Windows.Forms.MainMenu(this.components);
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.lblError = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.Bar1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnNext
            // 
            this.btnNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNext.AutoSize = true;
            this.btnNext.Location = new System.Drawing.Point(482, 484);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(72, 13);
            this.btnNext.TabIndex = 45;
            this.btnNext.TabStop = true;
            this.btnNext.Text = "Next Page >>";
            this.btnNext.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.btnNext_LinkClicked_1);
            // 
            // btnPrev
            // 
            this.btnPrev.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnPrev.AutoSize = true;
            this.btnPrev.Location = new System.Drawing.Point(31, 484);
            this.btnPrev.Name = "btnPrev";
            this.btnPrev.Size = new System.Drawing.Size(91, 13);
            this.btnPrev.TabIndex = 43;
            this.btnPrev.TabStop = true;
            this.btnPrev.Text = "<< Previous Page";
            this.btnPrev.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.btnPrev_LinkClicked_1);
            // 
            // bOK
            // 
            this.bOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.bOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bOK.Location = new System.Drawing.Point(378, 515);
            this.bOK.Name = "bOK";
            this.bOK.Size = new System.Drawing.Size(105, 27);
            this.bOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.bOK.TabIndex = 0;
            this.bOK.Text = "&OK";
            this.bOK.Click += new System.EventHandler(this.bOK_Click);
            // 
            // bCancel
            // 
            this.bCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.bCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bCancel.Location = new System.Drawing.Point(489, 515);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new System.Drawing.Size(105, 27);
            this.bCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.bCancel.TabIndex = 40;
            this.bCancel.Text = "&Cancel";
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            // 
            // chkImageStretch
            // 
            this.chkImageStretch.Name = "chkImageStretch";
            this.chkImageStretch.Text = "Stretch Image to Fit";
            this.chkImageStretch.Click += new System.EventHandler(this.chkImageStretch_Click);
            // 
            // ButtonItem5
            // 
            this.ButtonItem5.AutoExpandOnClick = true;
            this.ButtonItem5.Image = ((System.Drawing.Image)(resources.GetObject("ButtonItem5.Image")));
            this.ButtonItem5.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.ButtonItem5.Name = "ButtonItem5";
            this.ButtonItem5.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.chkImageStretch});
            this.ButtonItem5.Tooltip = "Tools";
            this.ButtonItem5.Visible = false;
            // 
            // btnCrop
            // 
            this.btnCrop.BeginGroup = true;
            this.btnCrop.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnCrop.Image = ((System.Drawing.Image)(resources.GetObject("btnCrop.Image")));
            this.btnCrop.Name = "btnCrop";
            this.btnCrop.Text = "Crop";
            this.btnCrop.Tooltip = "Select an area of the image to crop to";
            this.btnCrop.Click += new System.EventHandler(this.btnCrop_Click);
            // 
            // btnRotate2
            // 
            this.btnRotate2.Image = ((System.Drawing.Image)(resources.GetObject("btnRotate2.Image")));
            this.btnRotate2.Name = "btnRotate2";
            this.btnRotate2.Text = "Rotate";
            this.btnRotate2.Tooltip = "Rotate 90 degrees";
            this.btnRotate2.Click += new System.EventHandler(this.btnRotate2_Click);
            // 
            // btnRotate1
            // 
            this.btnRotate1.BeginGroup = true;
            this.btnRotate1.Image = ((System.Drawing.Image)(resources.GetObject("btnRotate1.Image")));
            this.btnRotate1.Name = "btnRotate1";
            this.btnRotate1.Text = "Rotate";
            this.btnRotate1.Tooltip = "Rotate 90 degrees";
            this.btnRotate1.Click += new System.EventHandler(this.btnRotate1_Click);
            // 
            // lblFileName
            // 
            this.lblFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFileName.BackColor = System.Drawing.Color.Transparent;
            this.lblFileName.Location = new System.Drawing.Point(147, 484);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.Size = new System.Drawing.Size(316, 21);
            this.lblFileName.TabIndex = 44;
            this.lblFileName.Text = "Label1";
            this.lblFileName.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnReset
            // 
            this.btnReset.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnReset.Enabled = false;
            this.btnReset.Image = ((System.Drawing.Image)(resources.GetObject("btnReset.Image")));
            this.btnReset.Name = "btnReset";
            this.btnReset.Text = "Reset";
            this.btnReset.Tooltip = "Reset to initial image";
            this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
            // 
            // btnPaste
            // 
            this.btnPaste.Image = ((System.Drawing.Image)(resources.GetObject("btnPaste.Image")));
            this.btnPaste.Name = "btnPaste";
            this.btnPaste.Click += new System.EventHandler(this.btnPaste_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Image = ((System.Drawing.Image)(resources.GetObject("btnCopy.Image")));
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // btnCut
            // 
            this.btnCut.BeginGroup = true;
            this.btnCut.Image = ((System.Drawing.Image)(resources.GetObject("btnCut.Image")));
            this.btnCut.Name = "btnCut";
            this.btnCut.Click += new System.EventHandler(this.btnCut_Click);
            // 
            // btnSaveAs
            // 
            this.btnSaveAs.Image = ((System.Drawing.Image)(resources.GetObject("btnSaveAs.Image")));
            this.btnSaveAs.Name = "btnSaveAs";
            this.btnSaveAs.Text = "Save";
            this.btnSaveAs.Tooltip = "Save as...";
            this.btnSaveAs.Click += new System.EventHandler(this.btnSaveAs_Click);
            // 
            // ButtonItem1
            // 
            this.ButtonItem1.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.ButtonItem1.Image = ((System.Drawing.Image)(resources.GetObject("ButtonItem1.Image")));
            this.ButtonItem1.Name = "ButtonItem1";
            this.ButtonItem1.Text = "Open";
            this.ButtonItem1.Tooltip = "Open image or pdf file";
            this.ButtonItem1.Click += new System.EventHandler(this.btnOpen);
            // 
            // Bar1
            // 
            this.Bar1.AntiAlias = true;
            this.Bar1.Dock = System.Windows.Forms.DockStyle.Top;
            this.Bar1.DockedBorderStyle = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.Bar1.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.Bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.ButtonItem1,
            this.btnSaveAs,
            this.btnCut,
            this.btnCopy,
            this.btnPaste,
            this.btnClear,
            this.btnReset,
            this.btnRotate1,
            this.btnRotate2,
            this.btnCrop,
            this.ButtonItem5});
            this.Bar1.Location = new System.Drawing.Point(0, 0);
            this.Bar1.Name = "Bar1";
            this.Bar1.Size = new System.Drawing.Size(605, 31);
            this.Bar1.Stretch = true;
            this.Bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.Bar1.TabIndex = 42;
            this.Bar1.TabStop = false;
            this.Bar1.Text = "Bar1";
            // 
            // btnClear
            // 
            this.btnClear.BeginGroup = true;
            this.btnClear.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnClear.Image = ((System.Drawing.Image)(resources.GetObject("btnClear.Image")));
            this.btnClear.Name = "btnClear";
            this.btnClear.Text = "Clear";
            this.btnClear.Tooltip = "Clear image";
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click_1);
            // 
            // PictureBox1
            // 
            this.PictureBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.PictureBox1.BackColor = System.Drawing.Color.WhiteSmoke;
            this.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default;
            this.PictureBox1.ForeColor = System.Drawing.Color.Black;
            this.PictureBox1.Location = new System.Drawing.Point(12, 42);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(581, 436);
            this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.PictureBox1.TabIndex = 39;
            this.PictureBox1.TabStop = false;
            this.PictureBox1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PictureBox1_MouseDown);
            this.PictureBox1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PictureBox1_MouseMove);
            this.PictureBox1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PictureBox1_MouseUp);
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.lblError.ForeColor = System.Drawing.Color.Maroon;
            this.lblError.Location = new System.Drawing.Point(9, 525);
            this.lblError.Name = "lblError";
            this.lblError.Size = new System.Drawing.Size(39, 13);
            this.lblError.TabIndex = 46;
            this.lblError.Text = "lblError";
            // 
            // ImageEditorDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(605, 547);
            this.Controls.Add(this.lblError);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.btnPrev);
            this.Controls.Add(this.bOK);
            this.Controls.Add(this.bCancel);
            this.Controls.Add(this.lblFileName);
            this.Controls.Add(this.Bar1);
            this.Controls.Add(this.PictureBox1);
            this.DoubleBuffered = true;
            this.Menu = this.MainMenu1;
            this.Name = "ImageEditorDialog";
            this.Text = "Image";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ImageEditorDialog_FormClosing);
            this.Resize += new System.EventHandler(this.ImageEditorForm_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.Bar1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
#endregion
    }

}
