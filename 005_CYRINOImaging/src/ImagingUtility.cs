/*
 * Loads raster images and Windows metafiles into one holder, then rotates, resizes, thumbnails,
 * saves or decorates them with GDI+, and also renders PDF pages to images. ImagingUtility keeps
 * its working image in m_inputImage; a metafile load also fills m_inputMetaFile, and _ImageFormat
 * decides which of the two Height, Width and ToBitmap read. Load through the constructor or
 * OpenFromFile before calling instance members, because they read m_inputImage without a null
 * check. Rotate and Resize replace m_inputImage in place, while the thumbnail, reflection and
 * badge members return new bitmaps. PDFImage tries one PDF renderer and falls back to a second if
 * the first throws.
 */
namespace CYRINO.Imaging
{
    using System;
    using System.Linq;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Runtime.InteropServices;
    using Cyotek.GhostScript.PdfConversion;
    using Cyotek.GhostScript;
    using System.Windows.Forms;

    #region Default ImagingUtility Class
    /// <summary>
    /// default ImagingUtility Class
    /// Graphics Operations Class
    /// Creates Bitmap objects and Gdi+ graphics surfaces without
    /// having to keep track of manual resource deletion
    /// </summary>
    #endregion
    public class ImagingUtility
    {
        #region Declarations

        /// <summary>
        /// Records how the current image was loaded; in the Metafile state Height, Width and
        /// ToBitmap read m_inputMetaFile instead of m_inputImage.
        /// </summary>
        public enum ImageTypes
        {
            #region Set Image Type
            #endregion
            Bitmap = 0,
            Metafile = 1
        }

        public enum ImagePixelFormats
        {
            #region Set Image PixelFormat
            #endregion
            Bitmap = 0,
            Metafile = 1
        }

        /// <summary>
        /// The working image that most members read; Rotate and Resize overwrite it, and the
        /// file-based CreateThumbNail overloads replace it with the newly loaded file.
        /// </summary>
        public Image m_inputImage = null;
        /// <summary>
        /// Set only by metafile loads, and then it holds the same object as m_inputImage.
        /// </summary>
        public Metafile m_inputMetaFile = null;

        /// <summary>
        /// Holds the path as the caller passed it; OpenFromFile lowercases it only while testing
        /// the extension.
        /// </summary>
        private string _inputImagePath;
        /// <summary>
        /// Clear resets this to Bitmap, so a fresh or cleared instance reports Bitmap until a
        /// metafile is loaded.
        /// </summary>
        private ImageTypes _ImageFormat = ImageTypes.Bitmap;


        #region Rotate, Resize & Crop Declarations
        /// <summary>
        /// Rotate takes degrees as text in this same form, and only "90", "180" and "270" change
        /// the image there.
        /// </summary>
        public struct RotateType
        {
            #region Set Rotate Degrees
            #endregion
            public string Degrees;
        }

        public struct ResizeType
        {
            #region Set Resize Width, Height
            #endregion
            public string Height;
            public string Width;
        }

        public struct CropType
        {
            #region Set Crop Width, Height
            #endregion
            public string Height;
            public string Width;
        }

        /// <summary>
        /// Filled with the lowercased path on raster loads only; Clear leaves it unchanged, so it
        /// can still hold the path of an earlier file.
        /// </summary>
        public string m_pathOutputImage = "";

        #endregion
        #endregion

        #region Destructor
        /// <summary>
        /// Drops the reference to the working image and disposes nothing.
        /// </summary>
        ~ImagingUtility()
        {
            m_inputImage = null;
        }
        #endregion

        #region Default Constructor
        public ImagingUtility()
        {
        }
        #endregion

        #region Public Imaging options
        /// <summary>
        /// Exceptions from OpenFromFile pass straight out of this constructor.
        /// </summary>
        public ImagingUtility(string Filename)
        {
            OpenFromFile(Filename);
        }

        #region Open from a file
        ///Open an image from a file
        ///
        /// <summary>
        /// Open an image from a file 
        /// </summary>
        /// <param name="Filename">Surce file to be opened</param>
        /// <returns>Always False; an exception is thrown on failure</returns>
        /// <remarks></remarks>
        public bool OpenFromFile(string Filename)
        {
            #region Reset Internal Declarations
            // Clearing first means that a failed load leaves no earlier image behind, and HasImage
            // then returns false.
            Clear();
            #endregion
            try
            {
                #region Determine if Input File is MetaFile type
                // The lowercased copy lets the extension test match ".WMF" or ".Emf" as well.
                _inputImagePath = Filename.ToLower();
                if (_inputImagePath.EndsWith(".wmf") || _inputImagePath.EndsWith(".emf"))
                {
                    #region Load as MetaFileType
                    // The metafile is also stored in m_inputImage, as the Metafile constructor
                    // does, so members based on m_inputImage work on an instance loaded this way.
                    m_inputMetaFile = new Metafile(Filename);
                    m_inputImage = m_inputMetaFile;
                    _ImageFormat = ImageTypes.Metafile;
                    #endregion
                }
                else
                {
                    #region Load as BitmapType
                    // Raster files are loaded through GetImageFromFile, so the file is not kept
                    // locked after loading.
                    m_inputImage = GetImageFromFile(_inputImagePath);
                    // The output path is the lowercased input path, e.g. "C:\Img\A.JPG" becomes
                    // "c:\img\a.jpg".
                    m_pathOutputImage = _inputImagePath;
                    _ImageFormat = ImageTypes.Bitmap;
                    #endregion
                }
                // Restores the caller's original casing, which ImageFileName then returns.
                _inputImagePath = Filename;
                #endregion
            }
            catch (Exception ex)
            {
                #region Handle process error
                // Only the message text of the caught exception is kept in the new exception.
                throw new Exception("Cannot load image from file. " + ex.Message);
                #endregion            
            }
            #region Default Return
            // Success also returns false, so callers learn about failure only through the
            // exception.
            return false;
            #endregion
        }
        #endregion

        #region Open from a Bitmap type Image
        ///Open an image from a Bitmap run time object
        ///
        /// <summary>
        /// Open an image from a Bitmap run time object
        /// </summary>
        /// <param name="MyImage"></param>
        /// <remarks></remarks>
        public ImagingUtility(Image MyImage)
        {
            #region Reset Internal Declarations
            // The Image is stored as given and tagged Bitmap even if it is a Metafile, so Height
            // and Width then read it through m_inputImage.
            Clear();
            #endregion
            try
            {
                m_inputImage = MyImage;
                _ImageFormat = ImageTypes.Bitmap;
            }
            catch (Exception ex)
            {
                #region Handle process error
                throw new Exception("Cannot load image from bitmap. " + ex.Message);
                #endregion            
            }
        }
        #endregion

        #region Open from a Metafile type Image
        ///Open an image from a Metafile of WindowsMetaFileformat Or EMF Format run time object        
        ///
        /// <summary>
        /// Open an image from a Metafile of WindowsMetaFileformat Or EMF Format run time object        
        /// </summary>
        /// <param name="MyMetafile"></param>
        /// <remarks></remarks>
        public ImagingUtility(Metafile MyMetafile)
        {
            #region Reset Internal Declarations
            Clear();
            #endregion
            try
            {
                m_inputMetaFile = MyMetafile;
                m_inputImage = MyMetafile;
                _ImageFormat = ImageTypes.Metafile;
            }
            catch (Exception ex)
            {
                #region Handle process error
                throw new Exception("Cannot load image from metafile. " + ex.Message);
                #endregion            
            }
        }
        #endregion
        #endregion

        #region Reset Internal Declarations
        ///Clear all image declarations        
        /// <summary>
        /// Clear all image declarations        
        /// </summary>
        /// <remarks></remarks>
        public void Clear()
        {
            #region Reset Internal Declarations
            // Only the references are dropped; the images are not disposed, and m_pathOutputImage
            // is not reset.
            m_inputImage = null;
            m_inputMetaFile = null;
            _inputImagePath = "";
            _ImageFormat = ImageTypes.Bitmap;
            #endregion
        }
        #endregion

        #region Properties
        ///Exposure of internal properties

        #region 1.Type of image format in use, Format
        /// <summary>
        /// Exposure of internal properties
        /// </summary>
        /// <value>1.Type of image format in use, Format</value>
        /// <value>2.Height of the image, Height</value>
        /// <value>3.Is there a valid image loaded for processing, HasImage</value>
        /// <value>4.Internal name of loaded image Filename,  ImageFileName</value>
        /// <value>6.Is it a Windows MetaFile, IsMetafile</value>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public ImageTypes Format
        {
            get { return _ImageFormat; }
        }
        #endregion

        #region 2.Height of the image, Height
        /// <summary>
        /// </summary>
        /// <value>2.Height of the image, Height</value>
        /// <value>3.Is there a valid image loaded for processing, HasImage</value>
        /// <value>4.Internal name of loaded image Filename,  ImageFileName</value>
        /// <value>6.Is it a Windows MetaFile, IsMetafile</value>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public Int32 Height
        {
            get
            {
                // Throws NullReferenceException when nothing is loaded, since neither branch
                // checks for null.
                if (_ImageFormat == ImageTypes.Bitmap)
                {
                    return m_inputImage.Height;
                }
                else
                {
                    return m_inputMetaFile.Height;
                }
            }
        }
        #endregion

        #region 3.Is there a valid image loaded for processing, HasImage
        /// <summary>
        /// </summary>
        /// <value>3.Is there a valid image loaded for processing, HasImage</value>
        /// <value>4.Internal name of loaded image Filename,  ImageFileName</value>
        /// <value>6.Is it a Windows MetaFile, IsMetafile</value>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool HasImage
        {
            // A metafile load sets both fields, so in practice this reflects m_inputImage.
            get { return (m_inputImage != null || m_inputMetaFile != null); }
        }
        #endregion

        #region 4.Internal name of loaded image Filename, ImageFileName
        /// <summary>
        /// </summary>
        /// <value>4.Internal name of loaded image Filename,  ImageFileName</value>
        /// <value>6.Is it a Windows MetaFile, IsMetafile</value>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public string ImageFileName
        {
            // Returns "" after Clear or after construction from an Image or Metafile object.
            get { return this._inputImagePath; }
        }
        #endregion

        #region 6.Is it a Windows MetaFile, IsMetafile
        /// <summary>
        /// </summary>
        /// <value>6.Is it a Windows MetaFile, IsMetafile</value>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool IsMetafile
        {
            // This tests the RawFormat of m_inputImage, not _ImageFormat.
            get { return (Equals(m_inputImage.RawFormat, ImageFormat.Wmf) || Equals(m_inputImage.RawFormat, ImageFormat.Emf)); }
        }
        #endregion

        #region 7.Width of the image, Width
        /// <summary>
        /// </summary>
        /// <value>7.Width of the image, Width</value>
        /// <returns></returns>
        /// <remarks></remarks>
        public Int32 Width
        {
            get
            {
                // Uses the same branching as Height, with the same null behaviour.
                if (_ImageFormat == ImageTypes.Bitmap)
                {
                    return m_inputImage.Width;
                }
                else
                {
                    return m_inputMetaFile.Width;
                }
            }
        }
        #endregion
        #endregion

        #region Methods

        #region ToBitmap
        ///Convert loaded image to Bitmap type       
        ///
        /// <summary>
        /// Convert loaded image to Bitmap type       
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public Image ToBitmap()
        {
            #region Convert image to Bitmap type
            // In Bitmap mode the stored instance itself is returned, so changes made by the caller
            // affect this holder.
            if (_ImageFormat == ImageTypes.Bitmap)
            {
                return m_inputImage;
            }
            else
            {
                // A metafile is rasterised into a new bitmap of its own Width by Height, and each
                // call creates another bitmap.
                Bitmap Bmp = new Bitmap(m_inputMetaFile.Width, m_inputMetaFile.Height);
                Graphics G = Graphics.FromImage(Bmp);
                G.DrawImage(m_inputMetaFile, 0, 0, Bmp.Width, Bmp.Height);
                G.Dispose();
                return Bmp;
            }
            #endregion
        }
        #endregion

        #region Draw MetaFile Record
        #region Default MetaFileCallback
        ///Draws a MetaFileCallback callback
        ///
        /// <summary>
        /// Draws a MetaFileCallback callback
        /// </summary>
        private bool MetafileCallback(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr data, PlayRecordCallback callbackData)
        {
            // The signature matches the Graphics.EnumerateMetafileProc delegate, and each record
            // is replayed onto m_inputMetaFile.
            byte[] dataArray = null;
            // Dance around unmanaged code.
            if (data != IntPtr.Zero)
            {
                // The buffer is one byte longer than the data copied into it; when data is
                // IntPtr.Zero, a null array is passed to PlayRecord.
                dataArray = new byte[dataSize + 1];
                Marshal.Copy(data, dataArray, 0, dataSize);
            }
            // Play the record.
            m_inputMetaFile.PlayRecord(recordType, flags, dataSize, dataArray);
            // Continue enumerating metafile records.
            return true;
        }
        #endregion
        #endregion

        #region Rotate Image
        ///Rotate an image of the loaded file     
        ///
        /// <summary>
        /// Rotate an image of the loaded file     
        /// </summary>
        /// <param name="Flip">Flip direction, RotateChoice</param>
        public void Rotate(string Flip)
        {
            #region Internal declarations
            try
            {
                #region Flip Orientation
                // RotateFlipType turns clockwise, so "90" maps to Rotate270 and turns the image 90
                // degrees counter-clockwise, while "270" turns it 90 degrees clockwise. Any other
                // string leaves the image unchanged.
                switch (Flip)
                {
                    case "90":
                        m_inputImage.RotateFlip(RotateFlipType.Rotate270FlipNone);
                        break;
                    case "180":
                        m_inputImage.RotateFlip(RotateFlipType.Rotate180FlipNone);
                        break;
                    case "270":
                        m_inputImage.RotateFlip(RotateFlipType.Rotate90FlipNone);
                        break;
                }

                #endregion
            }
            catch (Exception ex)
            {
                try
                {
                    // If rotating in place throws, the image is redrawn at the same size into a
                    // new default-format bitmap and the copy is rotated. The cast throws if
                    // m_inputImage is not a Bitmap, and the outer catch then reports that.
                    Bitmap sourceImage = (Bitmap)m_inputImage;
                    Bitmap NewImage = new Bitmap(Convert.ToInt32(m_inputImage.Width), Convert.ToInt32(m_inputImage.Height));
                    using (Graphics g = Graphics.FromImage(NewImage))
                    {
                        g.SmoothingMode = SmoothingMode.HighQuality;
                        g.CompositingQuality = CompositingQuality.HighQuality;
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                        Rectangle rec = new Rectangle(0, 0, NewImage.Width - 1, NewImage.Height - 1);
                        // The copy is drawn at its resolution-scaled size from the origin. Pixels
                        // beyond the copy's bounds are cut off, and unfilled areas stay
                        // transparent.
                        g.DrawImage(sourceImage, new Point(0, 0));
                    }

                    switch (Flip)
                    {
                        case "90":
                            NewImage.RotateFlip(RotateFlipType.Rotate270FlipNone);
                            break;
                        case "180":
                            NewImage.RotateFlip(RotateFlipType.Rotate180FlipNone);
                            break;
                        case "270":
                            NewImage.RotateFlip(RotateFlipType.Rotate90FlipNone);
                            break;
                    }

                    // The rotated copy becomes the working image, so later calls see it.
                    this.m_inputImage = NewImage;
                    sourceImage = null;
                }
                catch (Exception)
                {
                    // The message comes from the first, in-place failure and not from this
                    // fallback.
                    throw new Exception("Cannot rotate image. " + ex.Message);
                }
            }
            #endregion
        }
        #endregion

        #region ResizeImage
        public Image Resize(int Height, int Width)
        {

            // When either size is zero or negative, the current image is returned and kept
            // unchanged.
            Image i = null;
            i = m_inputImage;
                try
                {
                    if (Height > 0 && Width > 0)
                    {
                        // GetThumbnailImage takes width before height, and the result is stretched
                        // to exactly that size without keeping the aspect ratio.
                        i = m_inputImage.GetThumbnailImage(Width, Height, null, System.IntPtr.Zero);
                    }
                    else
                    {
                        i = m_inputImage;
                    }
                }
                catch (Exception ex)
                {
                    throw ex;
                }
                finally
                {
                    // The finally block runs on failure as well; i still holds the old image then,
                    // so m_inputImage stays as it was.
                    m_inputImage = i;
                }
            
            

        
            return i;
        }

        /// <summary>
        /// Loads the file into m_inputImage and leaves _ImageFormat and m_inputMetaFile unchanged,
        /// then sizes the thumbnail with the instance overload.
        /// </summary>
        public Image CreateThumbNail(string FileName, int ThumbWidth, int ThumbHeight)
        {
            Image o = null;
            try
            {
                m_inputImage = GetImageFromFile(FileName);
                o = CreateThumbNail(ThumbWidth, ThumbHeight);
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot open image file '" + FileName + "'. " + ex.Message);
            }
            return o;
        }

        public static Image CreateThumbNail(Image img, int ThumbHeight)
        {
            // Derives the width that keeps the aspect ratio, e.g. an 800x600 image with
            // ThumbHeight 150 gets 150/600*800 = 200.
            int ThumbWidth = Convert.ToInt32(((float)(ThumbHeight) / (float)(img.Height)) * (float)(img.Width));
            return CreateThumbNail(img, ThumbWidth, ThumbHeight);
        }


        /// <summary>
        /// Landscape images are fitted to ThumbWidth and all others to ThumbHeight, and the other
        /// side scales by the same ratio. The requested size for the other side is ignored.
        /// </summary>
        public static Image CreateThumbNail(Image img, int ThumbWidth, int ThumbHeight)
        {

            int StdThumbHeight = 0;
            int StdThumbWidth = 0;
            // Only strictly wider images take this branch, so square images are sized by height.
            if (img.Width > img.Height)
            {
                StdThumbWidth = ThumbWidth;

                if (img.Width > StdThumbWidth)
                {
                    // Shrinks to the requested width, e.g. 800x600 with ThumbWidth 200 gives
                    // 600*200/800 = 150 rows.
                    StdThumbHeight = Convert.ToInt32(img.Height * ((float)(StdThumbWidth) / (float)(img.Width)));
                }
                else if (img.Width >= ThumbWidth)
                {
                    // This branch runs only when the width equals ThumbWidth, and the ratio is
                    // then 1, so the height stays the same.
                    StdThumbHeight = Convert.ToInt32((img.Height * ((float)(img.Width) / (float)(StdThumbWidth))));
                }
                else
                {
                    // Smaller images are enlarged, e.g. 100x50 with ThumbWidth 200 gives a height
                    // of 50*2 = 100.
                    StdThumbHeight = Convert.ToInt32(img.Height * ((float)(StdThumbWidth) / (float)(img.Width)));
                }
            }
            else
            {
                // Square and portrait images are fixed to ThumbHeight, e.g. 600x800 with
                // ThumbHeight 200 gives a width of 600*200/800 = 150.
                StdThumbHeight = ThumbHeight;

                if (img.Height > ThumbHeight)
                {
                    float ScaleFactor = (float)(StdThumbHeight) / (float)(img.Height);
                    StdThumbWidth = Convert.ToInt32((img.Width * ((float)(StdThumbHeight) / (float)(img.Height))));
                }
                else if (img.Height >= ThumbHeight)
                {
                    // This branch runs only when the height equals ThumbHeight, so the width stays
                    // the same.
                    StdThumbWidth = Convert.ToInt32((img.Width * ((float)(img.Height) / (float)(StdThumbHeight))));
                }
                else
                {
                    StdThumbWidth = Convert.ToInt32((img.Width * ((float)(StdThumbHeight) / (float)(img.Height))));
                }
            }

            // If either side is zero, nothing is drawn and the input object is returned.
            if (img.Height > 0 && img.Width > 0)
            {

                Bitmap bm = new Bitmap(StdThumbWidth, StdThumbHeight);
                using (Graphics gr = Graphics.FromImage(bm))
                {
                    gr.SmoothingMode = SmoothingMode.HighQuality;
                    gr.CompositingQuality = CompositingQuality.HighQuality;
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic;
                    // The rectangle is one pixel short of each side, so the Silver border drawn on
                    // it stays inside the bitmap.
                    Rectangle rec = new Rectangle(0, 0, bm.Width - 1, bm.Height - 1);
                    gr.DrawImage(img, rec);
                    // The thumbnail always gets a one-pixel Silver frame over the outer edge of
                    // the scaled image.
                    gr.DrawRectangle(new Pen(Brushes.Silver, 1), rec);
                }
                // This nulls only the local parameter, and the caller's image is not disposed.
                img = null;
                return bm;
            }
            else
            {
                return img;
            }
        }
        #endregion

        #region CreateThumbNail
        /// <summary>
        /// Width is derived from the loaded image's aspect ratio, as in the static height-only
        /// overload, and the file replaces m_inputImage.
        /// </summary>
        public Image CreateThumbNail(string FileName, int ThumbHeight)
        {
            Image o = null;
            try
            {
                this.m_inputImage = GetImageFromFile(FileName);
                int ThumbWidth = Convert.ToInt32(((float)(ThumbHeight) / (float)(m_inputImage.Height)) * (float)(m_inputImage.Width));
                o = CreateThumbNail(ThumbWidth, ThumbHeight);
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot open image file '" + FileName + "'. " + ex.Message);
            }
            return o;

        }

        /// <summary>
        /// Create a Thumbnail of the image.
        ///
        /// Thumbnail image will be bounded in some way to the size image, so that the
        /// smallest image axis fits exactly in the thumb. Alternatively, you can fix the height
        /// and scale gracefully the width to match the height percent
        /// </summary>
        /// <param name="ThumbWidth"></param>
        /// <param name="ThumbHeight"></param>
        /// <returns></returns>
        public Image CreateThumbNail(int ThumbWidth, int ThumbHeight)
        {
            // Uses the same sizing rules as the static CreateThumbNail(Image, int, int), applied
            // to m_inputImage.
            int StdThumbHeight = 0;
            int StdThumbWidth = 0;
            if (m_inputImage.Width > m_inputImage.Height)
            {
                StdThumbWidth = ThumbWidth;

                if (m_inputImage.Width > StdThumbWidth)
                {
                    StdThumbHeight = Convert.ToInt32(m_inputImage.Height * ((float)(StdThumbWidth) / (float)(m_inputImage.Width)));
                }
                else if (m_inputImage.Width >= ThumbWidth)
                {
                    StdThumbHeight = Convert.ToInt32((m_inputImage.Height * ((float)(m_inputImage.Width) / (float)(StdThumbWidth))));
                }
                else
                {
                    StdThumbHeight = Convert.ToInt32(m_inputImage.Height * ((float)(StdThumbWidth) / (float)(m_inputImage.Width)));
                }
            }
            else
            {
                StdThumbHeight = ThumbHeight;

                if (m_inputImage.Height > ThumbHeight)
                {
                    float ScaleFactor = (float)(StdThumbHeight) / (float)(m_inputImage.Height);
                    StdThumbWidth = Convert.ToInt32((m_inputImage.Width * ((float)(StdThumbHeight) / (float)(m_inputImage.Height))));
                }
                else if (m_inputImage.Height >= ThumbHeight)
                {
                    StdThumbWidth = Convert.ToInt32((m_inputImage.Width * ((float)(m_inputImage.Height) / (float)(StdThumbHeight))));
                }
                else
                {
                    StdThumbWidth = Convert.ToInt32((m_inputImage.Width * ((float)(StdThumbHeight) / (float)(m_inputImage.Height))));
                }
            }

            // The framed thumbnail is a new bitmap, and m_inputImage is left as it was.
            if (m_inputImage.Height > 0 && m_inputImage.Width > 0)
            {

                Bitmap bm = new Bitmap(StdThumbWidth, StdThumbHeight);
                using (Graphics gr = Graphics.FromImage(bm))
                {
                    gr.SmoothingMode = SmoothingMode.HighQuality;
                    gr.CompositingQuality = CompositingQuality.HighQuality;
                    gr.InterpolationMode = InterpolationMode.HighQualityBicubic;
                    Rectangle rec = new Rectangle(0, 0, bm.Width - 1, bm.Height - 1);
                    gr.DrawImage(m_inputImage, rec);
                    gr.DrawRectangle(new Pen(Brushes.Silver, 1), rec);
                }
                return bm;
            }
            else
            {
                return m_inputImage;
            }
        }
        #endregion

        #region GetImage
        public static Image GetImageFromFile(string fileName)
        {
            //Create a same size Bitmap;1:1
            Image Result = null;
            //We have to use a block.This is because the file attach in the bitmap wont be released.
            //After this block,the releasing will be finished.
            using (Stream r = File.OpenRead(fileName))
            {
                // The decoded image is cloned so that it no longer depends on the stream closed
                // below. The Bitmap cast needs a raster image, and OpenFromFile sends .wmf and
                // .emf paths to the Metafile constructor instead. Embedded colour management and
                // data validation are both turned off.
                Result = (Bitmap)Image.FromStream(r, false, false).Clone();
            }
            return Result;
        }
        #endregion

        #region SaveImage
        ///Save a file as a specific format  
        #region SaveImageAsBmp
        public static void SaveImageAsBMP(string FileName, Image img)
        {
            // Copying into a new Bitmap lets any Image, including a metafile, be encoded as BMP.
            Bitmap bmp = new Bitmap(img);
            MemoryStream ms = new MemoryStream();
            // FileMode.Create truncates an existing file before encoding starts, so an encoding
            // failure leaves an empty file.
            using (System.IO.FileStream outStream = new System.IO.FileStream(FileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite))
            {
                bmp.Save(ms, ImageFormat.Bmp);
                byte[] bmpArray = ms.ToArray();
                outStream.Write(bmpArray, 0, bmpArray.Length);
                outStream.Flush();
            }
        }
        #endregion

        #region SaveImageAsPng
        /// <summary>
        /// Works the same way as SaveImageAsBMP but encodes as PNG.
        /// </summary>
        public static void SaveImageAsPNG(string FileName, Image img)
        {
            Bitmap bmp = new Bitmap(img);
            MemoryStream ms = new MemoryStream();
            using (System.IO.FileStream outStream = new System.IO.FileStream(FileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite))
            {
                bmp.Save(ms, ImageFormat.Png);
                byte[] pngArray = ms.ToArray();
                outStream.Write(pngArray, 0, pngArray.Length);
                outStream.Flush();
            }
        }

        public string SaveImageAsPNG(string FileName)
        {

            // The lowercased name is used as is when the name already ends in "png", e.g.
            // "C:\Out\Photo.png" becomes "c:\out\photo.png".
            string OutputFile = FileName.ToLower();
            try
            {
                #region Modify output file name (Leave all PNG files with PNG extension.)
                // The test is case-sensitive and needs no dot, so "photo.PNG" is renamed to
                // "photo.png" and "mypng" is kept without an extension.
                if (!FileName.EndsWith("png"))
                {
                    string dir = Convert.ToString(System.IO.Path.GetDirectoryName(FileName));
                    // Keeps the original directory and base name, e.g. "C:\Out\Photo.JPG" becomes
                    // "C:\Out\Photo.png"; a bare file name gets no directory prefix.
                    OutputFile = (string.IsNullOrEmpty(dir) ? "" : this.AddBackSlash(dir))
                        + Path.GetFileNameWithoutExtension(FileName) + ".png";
                }
                #endregion

                #region Save with new file name
                // Saves the working image through the static overload, which copies it into a new
                // Bitmap first.
                ImagingUtility.SaveImageAsPNG(OutputFile, this.m_inputImage);
                #endregion
            }
            catch (Exception ex)
            {
                throw new Exception("Save error: " + ex.Message + ", File: " + OutputFile);
            }
            // Returns the path actually written, so callers can learn the renamed file.
            return OutputFile;
        }
        #endregion

        #region ImageToByteArray
        public static byte[] ImageToByteArray(System.Drawing.Image image)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                // Always encodes as JPEG with the encoder's default quality, regardless of the
                // source format.
                image.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
                return ms.ToArray();
            }
        }
        #endregion

        #region SaveImageAsJPG
        public static Image SaveImageAsJPG(string fileName, byte[] imgByte)
        {
            // A null array writes nothing, and the method returns null in every case.
            if (imgByte != null)
            {
                using (MemoryStream ms = new MemoryStream(imgByte))
                {
                    // Image.Save(string) keeps the format the bytes decoded as, e.g. JPEG for
                    // output from ImageToByteArray. The stream stays open until the save finishes.
                    Image.FromStream(ms).Save(fileName);
                }
            }
            return null;
        }
        #endregion

        #endregion

        #region AddBackSlash
        ///Add a backslash to a string path       
        /// <summary>
        /// Add a backslash to a string path       
        /// </summary>
        /// <param name="cPath"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public string AddBackSlash(string cPath)
        {
            // Both branches return the trimmed path, e.g. " C:\Out " becomes "C:\Out\" and
            // "C:\Out\" stays unchanged.
            if (cPath.Trim().EndsWith("\\"))
            {
                return cPath.Trim();
            }
            else
            {
                return cPath.Trim() + "\\";
            }
        }
        #endregion

        #region DrawReflection
        public Image DrawReflection(Image inputImage, Color _BackgroundColor, int _Reflectivity)
        {
            // Adds Reflectivity/255 of the height below the image, e.g. height 200 with
            // Reflectivity 128 gives 200 + 100.39, which rounds to 300.
            int height =System.Convert.ToInt32(inputImage.Height + (inputImage.Height * System.Convert.ToSingle((_Reflectivity / 255d))));
            Bitmap bmp = new Bitmap(inputImage.Width, height, PixelFormat.Format24bppRgb);
            // With matching resolution, DrawImage at a Point draws the source pixel for pixel.
            bmp.SetResolution(inputImage.HorizontalResolution, inputImage.VerticalResolution);

            Graphics gImage = Graphics.FromImage(bmp);
            gImage.Clear(_BackgroundColor);
            gImage.DrawImage(inputImage, new Point(0, 0));
            // This is set after the first draw, so it affects only the reflection drawn later.
            gImage.InterpolationMode = InterpolationMode.HighQualityBicubic;

            Rectangle srcRect = new Rectangle(0, inputImage.Size.Height, inputImage.Size.Width, inputImage.Size.Height);
            // Integer division gives the strip height, e.g. 200*128/255 = 100. A Reflectivity of 0
            // produces a zero-height bitmap, which the Bitmap constructor rejects.
            int reflectionHeight = Convert.ToInt32(Convert.ToInt32(inputImage.Height * _Reflectivity) / (255));
            Image reflectionImage = new Bitmap(inputImage.Width, reflectionHeight);
            Graphics gReflection = Graphics.FromImage(reflectionImage);
            // Copies the bottom strip of the source, e.g. rows 100 to 199 for the example above.
            gReflection.DrawImage(inputImage,
              new Rectangle(0, 0, reflectionImage.Width, reflectionImage.Height),
              0, inputImage.Height - reflectionImage.Height,
              reflectionImage.Width, reflectionImage.Height, GraphicsUnit.Pixel);
            // Rotate180FlipX equals a vertical flip, so the strip is mirrored upside down.
            reflectionImage.RotateFlip(RotateFlipType.Rotate180FlipX);

            // The reflection starts right below the original, at y equal to the input height, and
            // is as tall as the strip.
            Rectangle destRect = new Rectangle(srcRect.X, srcRect.Y,
              srcRect.Width, (Convert.ToInt32(srcRect.Height * _Reflectivity) / (255)));
            gImage.DrawImage(reflectionImage, destRect);

            // At 90 degrees the gradient runs downward, from the background colour with alpha 255
            // - Reflectivity at the top to an opaque background at the bottom, so the reflection
            // fades out. FromArgb throws unless Reflectivity lies between 0 and 255.
            LinearGradientBrush brush = new LinearGradientBrush(
              destRect,
              Color.FromArgb((255 - _Reflectivity), _BackgroundColor), _BackgroundColor,
              90, false);
            gImage.FillRectangle(brush, destRect);
            return bmp;
        }
        #endregion

        #region DrawBadge
        public Image DrawBadge(Image inputImage, string text,Color BadgeColor)
        {
            // The badge is drawn on a same-size copy, and the input image is left unchanged.
            Bitmap bitmap = new Bitmap(inputImage, inputImage.Width, inputImage.Height);
            Graphics g = Graphics.FromImage(bitmap);

            //Find out the width of the text 
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;
            Font fnt = new Font("Tahoma", 8, FontStyle.Bold);
            // The text size measured in the bold 8-point Tahoma font sets the badge size.
            SizeF textSize = g.MeasureString(text, fnt);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.DrawImage(inputImage, new Point(0, 0));
            
            // Places the ellipse in the bottom-right corner with a one-pixel gap to the right and
            // two below, e.g. a 20x13 text gives a rectangle of (W-26, H-16, 25, 14).
            Rectangle rect = new Rectangle(
                                (int)(inputImage.Width - (textSize.Width + 6)),
                                (int)(inputImage.Height - (textSize.Height + 3)), 
                                (int)(textSize.Width + 5), 
                                (int)(textSize.Height + 1));

            // draw the badge
            g.FillEllipse(new SolidBrush(BadgeColor),rect);

            // Moves the text down by one pixel inside the ellipse; it stays centred both ways.
            rect.Y += 1; 
            g.DrawString(text, fnt, Brushes.White, rect, sf);
            fnt = null;
            sf = null;
            return bitmap;
        }

        #endregion
        #endregion

    }

    /// <summary>
    /// Renders a single PDF page to an Image. Pages are numbered from zero, and a second renderer
    /// is tried if the first one throws.
    /// </summary>
    public  class PDFImage
    {
        public static Image GetPDFImage(string pdfFile, int pageNumber)
        {
            Image oImg = null;
            try
            {
                Pdf2Image oPDF = new Pdf2Image(pdfFile);
                // Pdf2Image counts pages from one, so the zero-based pageNumber is shifted up by
                // one.
                oImg = oPDF.GetImage(pageNumber + 1);
            }
            catch (Exception ex)
            {
                try
                {
                    // Any failure of the first renderer, whatever its cause, leads to this second
                    // attempt with PDFRender4NET.
                    O2S.Components.PDFRender4NET.PDFFile  pdfSource = O2S.Components.PDFRender4NET.PDFFile.Open(pdfFile);
                    pdfSource.SerialNumber = "YOUR-PDFRENDER4NET-SERIAL-NUMBER";

                    // Passes the zero-based page number unchanged and renders at 96 DPI.
                    oImg = pdfSource.GetPageImage(pageNumber, 96);
                    

                }
                catch (Exception X)
                {
                    // The message reports the first renderer's failure, not this fallback's.
                    throw new Exception("Cannot create pdf. " + ex.Message );
                }

            }

            return oImg;
        }
    }
}
