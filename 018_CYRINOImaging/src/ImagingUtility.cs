/*
 * Loads, scales, rotates, decorates and saves System.Drawing images. Each instance keeps one
 * current image, next to static helpers that take and return images. OpenFromFile and the
 * constructors store the image in m_inputImage; for .wmf or .emf files the same Metafile also goes
 * in m_inputMetaFile. The kind is recorded in _ImageFormat, which Width, Height and ToBitmap read
 * to choose a field. Resize and the file-based CreateThumbNail overloads replace the stored image,
 * while the static rotate and save helpers copy what they are given first. GetImageFromFile is the
 * shared decoder for loading, thumbnailing and RotateAndOverwrite, and IronPdfHelper calls the
 * rotate helpers on rendered PDF pages.
 */
using System;
using System.Drawing.Imaging;
using System.Security.Principal;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Drawing.Drawing2D;

namespace CYRINO.Imaging
{
	public class ImagingUtility
    {
        ~ImagingUtility() { m_inputImage = null; }

        #region Private variables
   
        /// <summary>
        /// Current image that instance methods work on; Resize and the file-based CreateThumbNail
        /// overloads overwrite it with their result or with the newly loaded file.
        /// </summary>
        public Image m_inputImage = null;
        /// <summary>
        /// Set only for metafiles, and then to the same object as m_inputImage.
        /// </summary>
        public Metafile m_inputMetaFile = null;
        private string _inputImagePath;
        /// <summary>
        /// Selects which field Width, Height and ToBitmap read; Clear resets it to Bitmap.
        /// </summary>
        private ImageTypes _ImageFormat = new ImageTypes();
        /// <summary>
        /// Clear does not reset this, so after a metafile is loaded it still holds whatever path an
        /// earlier bitmap load left in it.
        /// </summary>
        public string m_pathOutputImage = "";

        #endregion
        #region Public properties
              
        public bool HasImage { get { return m_inputImage != null || m_inputMetaFile != null; } }
        public ImageTypes Format { get { return _ImageFormat; } }
        /// <summary>
        /// Chooses the field by the stored format.
        /// </summary>
        public int Height { get { if (_ImageFormat == ImageTypes.Bitmap) return m_inputImage.Height; else return m_inputMetaFile.Height; } }
        public string ImageFileName { get { return _inputImagePath; } }
        public bool IsMetafile
        {
            get
            {
                // Reads m_inputImage only; a metafile sets both fields.
                return (m_inputImage.RawFormat.Equals(ImageFormat.Wmf) || m_inputImage.RawFormat.Equals(ImageFormat.Emf));
            }
        }
        /// <summary>
        /// Check HasImage first: after Clear the format is Bitmap and m_inputImage is null, so this
        /// dereference throws NullReferenceException.
        /// </summary>
        public int Width { get { if (_ImageFormat == ImageTypes.Bitmap) return m_inputImage.Width; else return m_inputMetaFile.Width; } }

        #endregion
        #region Public structures
        public struct CropType
        {
            public string Height;
            public string Width;
        }
        public enum ImagePixelFormats
        {
            Bitmap = 0,
            Metafile = 1
        }
        public enum ImageTypes
        {
            Bitmap,
            Metafile
        }
        public struct ResizeType
        {
            public string Height;
            public string Width;
        }
        public struct RotateType
        {
            public string Degrees;
        }
        #endregion

        #region My Constructors and finalizers
        
        public ImagingUtility()
        {
        }

        public ImagingUtility(string Filename)
        {
            OpenFromFile(Filename);
        }

        public bool OpenFromFile(string Filename)
        {
            // Clearing first means a failed load leaves no earlier image behind, since the fields
            // are assigned only after the new image decodes.
            this.Clear();
            try
            {
                // The lower-cased copy only serves the extension test, making it case-insensitive
                // (".EMF" matches); the path is stored again in its original spelling once loading
                // succeeds.
                _inputImagePath = Filename.ToLower();
                if (_inputImagePath.EndsWith(".wmf") || _inputImagePath.EndsWith(".emf"))
                {
                    m_inputMetaFile = new Metafile(Filename);
                    m_inputImage = m_inputMetaFile;
                    _ImageFormat = ImageTypes.Metafile;
                }
                else
                {
                    m_inputImage = GetImageFromFile(Filename);
                    // The output path is set only on the bitmap branch.
                    m_pathOutputImage = Filename;
                    _ImageFormat = ImageTypes.Bitmap;
                }
                _inputImagePath = Filename;
            }
            catch (Exception ex)
            {
                // Any load error becomes a plain Exception whose message starts with this text
                // followed by the inner message; the inner exception object itself is not
                // attached.
                throw new Exception("Cannot load image from file. " + ex.Message);
            }
            return false;
        }

        public static Image GetImageFromFile(string fileName)
        {
            Image img = null;
            using (var stream = File.OpenRead(fileName))
            {
                // Cloning inside the using block gives the image that is kept after the stream
                // closes. The cast to Bitmap means a decoded metafile fails here with
                // InvalidCastException.
                img = (Bitmap)Image.FromStream(stream, false, false).Clone();
            }
            try
            {
                // For multi-frame images such as animated GIFs or multipage TIFFs only frame 0 is
                // kept, drawn onto a new white-cleared bitmap so transparent pixels become white.
                // Any error in this step is swallowed and the plain clone is returned.
                FrameDimension dimension = new FrameDimension(img.FrameDimensionsList[0]);
                if (img.GetFrameCount(dimension) > 1)
                {
                    img.SelectActiveFrame(dimension, 0);
                    Image imgnew = (Image)img.Clone();
                    Bitmap jpgbitmap = new Bitmap(imgnew.Width, imgnew.Height);
                    Graphics gr = Graphics.FromImage(jpgbitmap);
                    gr.Clear(Color.White);
                    gr.DrawImage(imgnew, 0, 0);
                    img = jpgbitmap;
                }
            }
            catch (Exception ex) { }
            return img;
        }

        public static void SaveImageAsBMP(string FileName, Image img)
        {
            // Works on a Bitmap copy, so any Image, a metafile included, is rasterized;
            // FileMode.Create truncates an existing file before the encoded bytes are written.
            Bitmap bmp = new Bitmap(img);
            MemoryStream MS = new MemoryStream();
            using (FileStream FS = new FileStream(FileName, FileMode.Create, FileAccess.ReadWrite))
            {
                bmp.Save(MS, ImageFormat.Bmp);
                byte[] img_data = MS.ToArray();
                FS.Write(img_data, 0, img_data.Length);
                FS.Flush();
            }
        }

        public ImagingUtility(Image MyImage)
        {
            this.Clear();
            try
            {
                m_inputImage = MyImage;
                _ImageFormat = ImageTypes.Bitmap;
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot load image from bitmap. " + ex.Message);
            }
        }

        public ImagingUtility(Metafile MyMetafile)
        {
            this.Clear();
            try
            {
                m_inputMetaFile = MyMetafile;
                m_inputImage = MyMetafile;
                _ImageFormat = ImageTypes.Metafile;
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot load image from metafile. " + ex.Message);
            }
        }

        #endregion
        #region My Methods

        public void Clear()
        {
            m_inputImage = null;
            m_inputMetaFile = null;
            _inputImagePath = "";
            _ImageFormat = ImageTypes.Bitmap;
        }

        /// <summary>
        /// Bitmap format returns the stored image itself, not a copy. For a metafile it makes a new
        /// full-size canvas and draws the metafile over all of it.
        /// </summary>
        public Image ToBitmap()
        {
            if (_ImageFormat == ImageTypes.Bitmap)
                return m_inputImage;
            else
            {
                Bitmap bmp = new Bitmap(m_inputMetaFile.Width, m_inputMetaFile.Height);
                Graphics g = Graphics.FromImage(bmp);
                g.DrawImage(m_inputMetaFile, 0, 0, bmp.Width, bmp.Height);
                g.Dispose();
                return bmp;
            }
        }

        private bool MetafileCallback(EmfPlusRecordType recordType,
                                 int flags,
                                 int dataSize,
                                 IntPtr data,
                                 PlayRecordCallback callbackData)
        {
            byte[] dataArray = null;
            if (data != IntPtr.Zero)
            {
                // Record bytes are copied out of unmanaged memory before being replayed onto
                // m_inputMetaFile; a zero data pointer replays with a null array. Returning true
                // lets enumeration go on to the next record.
                dataArray = new byte[dataSize + 1];
                Marshal.Copy(data, dataArray, 0, dataSize);
            }

            m_inputMetaFile.PlayRecord(recordType, flags, dataSize, dataArray);
            return true;
        }

        public static Image RotateImage(Image img, bool right)
        {
            // The copy leaves the caller's image untouched; right turns 90° clockwise, otherwise
            // 270° clockwise, which is 90° counterclockwise.
            Bitmap bmp = new Bitmap(img);
            bmp.RotateFlip(right ? RotateFlipType.Rotate90FlipNone : RotateFlipType.Rotate270FlipNone);
            return bmp;
        }

        /// <summary>
        /// Only 180 and 270 are matched; any other value, 0 included, rotates 90° clockwise. The
        /// result is written back under the same name, in the format its extension names.
        /// </summary>
        public static void RotateAndOverwrite(string filename, int rotation)
        {
            using (Image img = GetImageFromFile(filename))
            {
                switch (rotation)
                {
                    case 180:
                        img.RotateFlip(RotateFlipType.Rotate180FlipNone);
                        break;
                    case 270:
                        img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                        break;
                    default:
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone);
                        break;
                }
                // GetImageFromFile keeps no handle on the file, so it can be saved over.
                img.Save(filename, IronPdfHelper.GetImageFormatFromExtension(filename));
            }
        }

        public static Image RotateImage90Increment(Image input, int rotation)
        {
            // Same angle mapping as RotateAndOverwrite, but on a new Bitmap; PDF page rendering in
            // IronPdfHelper passes 90, 180 or 270 here.
            Bitmap bmp = new Bitmap(input);
            switch (rotation)
            {
                case 180:
                    bmp.RotateFlip(RotateFlipType.Rotate180FlipNone);
                    break;
                case 270:
                    bmp.RotateFlip(RotateFlipType.Rotate270FlipNone);
                    break;
                default:
                    bmp.RotateFlip(RotateFlipType.Rotate90FlipNone);
                    break;
            }
            return bmp;
        }

        public Image Resize(int Height, int Width)
        {
            Image tmp = null;
            tmp = m_inputImage;
            try
            {
                // GetThumbnailImage takes width first, so the arguments are swapped relative to
                // this method's parameters. A zero or negative side skips scaling and keeps the
                // current image.
                if (Height > 0 && Width > 0)
                    tmp = m_inputImage.GetThumbnailImage(Width, Height, null, new IntPtr());
                else
                    tmp = m_inputImage;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Runs on every exit: on success it replaces the stored image with the scaled one,
                // and if scaling throws, tmp still refers to the old image, so the state stays as
                // it was.
                m_inputImage = tmp;
            }
            return tmp;
        }

        public Image CreateThumbNail(string FileName, int ThumbWidth, int ThumbHeight)
        {
            Image oPhoto = null;
            try
            {
                // Loading replaces the stored image, which stays replaced even when the thumbnail
                // step then throws.
                m_inputImage = GetImageFromFile(FileName);
                oPhoto = CreateThumbNail(ThumbWidth, ThumbHeight);
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot open image file '" + FileName + "'. " + ex.Message);
            }
            return oPhoto;
        }

        public static Image CreateThumbNail(Image img, int ThumbHeight)
        {
            // Width keeps the source aspect ratio: for an 800x600 image and ThumbHeight 150,
            // 150/600*800 gives 200, so a 200x150 box is passed on.
            int ThumbWidth = Convert.ToInt32((((float)ThumbHeight) / ((float)img.Height)) * img.Width);
            return CreateThumbNail( img, ThumbWidth, ThumbHeight);
        }

        public static Image CreateThumbNail(Image img, int ThumbWidth, int ThumbHeight)
        {
            int NewHeight = 0;
            int NewWidth = 0;
            // Only one target side is used: landscape images take ThumbWidth and derive the
            // height, all others (square included) take ThumbHeight and derive the width. The
            // middle branches are reached only when the source side equals the target, where the
            // factor is 1, so every path scales by target over source; 800x600 with ThumbWidth 200
            // gives 600*0.25 = 150.
            if (img.Width > img.Height)
            {
                NewWidth = ThumbWidth;
                if (img.Width > NewWidth)
                    NewHeight = Convert.ToInt32(img.Height * (((float)NewWidth) / ((float)img.Width)));
                else if (img.Width >= ThumbWidth)
                    NewHeight = Convert.ToInt32(img.Height * (((float)img.Width) / ((float)NewWidth)));
                else
                    NewHeight = Convert.ToInt32(img.Height * (((float)NewWidth) / ((float)img.Width)));
            }
            else
            {
                NewHeight = ThumbHeight;
                if (img.Height > ThumbHeight)
                {
                    NewWidth = Convert.ToInt32(img.Width * (((float)NewHeight) / ((float)img.Height)));
                }
                else if (img.Height >= ThumbHeight)
                    NewWidth = Convert.ToInt32(img.Width * (((float)img.Height) / ((float)NewHeight)));
                else
                    NewWidth = Convert.ToInt32(img.Width * (((float)NewHeight) / ((float)img.Height)));
            }

            // A non-positive side returns the input itself instead of a new bitmap.
            if (img.Height > 0 && img.Width > 0)
            {
                Bitmap bmPhoto = new Bitmap(NewWidth, NewHeight);
                using (Graphics gPhoto = Graphics.FromImage(bmPhoto))
                {
                    gPhoto.SmoothingMode = SmoothingMode.HighQuality;
                    gPhoto.CompositingQuality = CompositingQuality.HighQuality;
                    gPhoto.InterpolationMode = InterpolationMode.HighQualityBicubic;
                    Rectangle rect = new Rectangle(0, 0, bmPhoto.Width - 1, bmPhoto.Height - 1);
                    gPhoto.DrawImage(img, rect);
                }
                img = null;
                return bmPhoto;
            }
            return img;
        }

        public Image CreateThumbNail(string FileName, int ThumbHeight)
        {
            Image oPhoto = null;
            try
            {
                m_inputImage = GetImageFromFile(FileName);
                // Width comes from the loaded image's ratio, so the box matches its shape;
                // 1000x500 with ThumbHeight 100 gives width 200.
                int ThumbWidth = Convert.ToInt32((((float)ThumbHeight) / ((float)m_inputImage.Height)) * m_inputImage.Width);
                oPhoto = CreateThumbNail(ThumbWidth, ThumbHeight);
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot open image file '" + FileName + "'. " + ex.Message);
            }
            return oPhoto;
        }

        public Image CreateThumbNail(int ThumbWidth, int ThumbHeight)
        {
            Image tmp = m_inputImage;
            if (tmp.Height > 0 && tmp.Width > 0)
            {
                // Resize Image
                float ResizeFactor = Math.Min(((float)ThumbWidth / (float)tmp.Width), ((float)ThumbHeight / (float)tmp.Height));
                // The smaller of the two ratios fits the image inside the box without distortion,
                // and the int casts truncate: 800x600 into 200x200 gives factors 0.25 and 0.333,
                // so 0.25 and a 200x150 result.
                int NewHeight = (int)(ResizeFactor * tmp.Height);
                int NewWidth = (int)(ResizeFactor * tmp.Width);
                Bitmap bmPhoto = new Bitmap(NewWidth, NewHeight);
                using (Graphics gPhoto = Graphics.FromImage(bmPhoto))
                {
                    gPhoto.SmoothingMode = SmoothingMode.HighQuality;
                    gPhoto.CompositingQuality = CompositingQuality.HighQuality;
                    gPhoto.InterpolationMode = InterpolationMode.HighQualityBicubic;
                    Rectangle rect = new Rectangle(0, 0, bmPhoto.Width - 1, bmPhoto.Height - 1);
                    gPhoto.DrawImage(tmp, rect);
                }
                tmp = null;
                return bmPhoto;
            }
            else
            {
                // A zero-size image comes back as the stored object itself, not a copy.
                tmp = m_inputImage;
                return tmp;
            }
        }

        public static void SaveImageAsPNG(string FileName, Image img)
        {
            // Same copy-and-buffer steps as SaveImageAsBMP, encoded as PNG instead.
            Bitmap bmp = new Bitmap(img);
            MemoryStream MS = new MemoryStream();
            using (FileStream FS = new FileStream(FileName, FileMode.Create, FileAccess.ReadWrite))
            {
                bmp.Save(MS, ImageFormat.Png);
                byte[] img_data = MS.ToArray();
                FS.Write(img_data, 0, img_data.Length);
                FS.Flush();
            }
        }

        /// <summary>
        /// The stored image is saved as PNG. A name not ending in "png" gets ".png" put in place of
        /// its extension (the test ignores case), and the path actually written is returned.
        /// </summary>
        public string SaveImageAsPNG(string FileName)
        {
            string fileout = FileName;
            try
            {
                ImageFormat PicFormat = null;
                PicFormat = ImageFormat.Png;
                if (!FileName.ToLower().EndsWith("png"))
                    fileout = Path.ChangeExtension(FileName, ".png");
                m_inputImage.Save(fileout, PicFormat);
            }
            catch (Exception ex)
            {
                throw new Exception("Save error: " + ex.Message + ", File: " + fileout);
            }
            return fileout;
        }

        public static Image SaveImageAsJPG(string fileName, byte[] imgByte)
        {
            if (imgByte != null)
            {
                using (MemoryStream ms = new MemoryStream(imgByte))
                {
                    // Image.Save without a format uses the decoded image's own format where an
                    // encoder exists, else PNG; null bytes write nothing, and the method returns
                    // null either way.
                    Image newImage = Image.FromStream(ms);
                    newImage.Save(fileName);
                }
            }
            return null;
        }

        public string AddBackSlash(string cPath)
        {
            // Trims surrounding whitespace in both cases: " C:\temp " becomes "C:\temp\", while
            // "C:\temp\" is returned as is.
            if (cPath.Trim().EndsWith(@"\"))
                return cPath.Trim();
            else
                return cPath.Trim() + @"\";
        }

        public System.Drawing.Image DrawReflection(System.Drawing.Image inputImage, System.Drawing.Color _BackgroundColor,
               int _Reflectivity)
        {
            int _ReflectionOffset = 0;
            int _MirrorHeight;
            // Canvas height grows by the reflected fraction: height 200 with _Reflectivity 128
            // gives 200 + 200*0.502, rounded to 300.
            _MirrorHeight = (Convert.ToInt32(inputImage.Height + (inputImage.Height * Convert.ToSingle(_Reflectivity / 255.0))));
            Bitmap bitmap = new Bitmap(inputImage.Width, _MirrorHeight, PixelFormat.Format24bppRgb);
            bitmap.SetResolution(inputImage.HorizontalResolution, inputImage.VerticalResolution);
            Graphics g = Graphics.FromImage(bitmap);

            g.Clear(_BackgroundColor);
            g.DrawImage(inputImage, new Point(0, 0));
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            Rectangle rect = new Rectangle(0, inputImage.Size.Height + _ReflectionOffset, inputImage.Size.Width, inputImage.Size.Height);
            // Integer arithmetic: 200*128/255 = 100 rows. Reflectivity must be 1 to 255: 0 asks
            // for a zero-height bitmap, and values above 255 make the alpha below negative, and
            // System.Drawing rejects both.
            int _RectHeight = inputImage.Height * _Reflectivity / 255;
            Image ReflectImg = new Bitmap(inputImage.Width, _RectHeight);
            // Copies the bottom rows of the source into ReflectImg; Rotate180FlipX then flips it
            // vertically only, so the source's last row sits at the top of the mirror.
            Graphics.FromImage(ReflectImg).DrawImage(inputImage, new Rectangle(0, 0, ReflectImg.Width, ReflectImg.Height), 0,
                   (inputImage.Height - ReflectImg.Height) + _ReflectionOffset, ReflectImg.Width, ReflectImg.Height, GraphicsUnit.Pixel);
            ReflectImg.RotateFlip(RotateFlipType.Rotate180FlipX);
            Rectangle mirrorRect = new Rectangle(rect.X, rect.Y, rect.Width, rect.Height * _Reflectivity / 255);
            g.DrawImage(ReflectImg, mirrorRect);
            // Angle 90 runs the gradient downward, from the background at alpha 255 -
            // _Reflectivity to the opaque background, fading the reflection out; the 24bpp canvas
            // stores no alpha, so the result is opaque.
            LinearGradientBrush transparencyBrush = new LinearGradientBrush(mirrorRect, Color.FromArgb((255 - _Reflectivity),
                   _BackgroundColor), _BackgroundColor, 90);
            g.FillRectangle(transparencyBrush, mirrorRect);
            return bitmap;
        }

        public System.Drawing.Image DrawBadge(System.Drawing.Image inputImage, string text, System.Drawing.Color BadgeColor)
        {
            // Draws onto a same-size copy; the later DrawImage paints the source over it once more
            // before the badge goes on.
            Bitmap BadgedImage = new Bitmap(inputImage, inputImage.Width, inputImage.Height);
            Graphics BadgeGraphics = Graphics.FromImage(BadgedImage);
            StringFormat BadgeStringFormat = new StringFormat();
            BadgeStringFormat.Alignment = StringAlignment.Center;
            BadgeStringFormat.LineAlignment = StringAlignment.Center;
            Font BadgeFont = new Font("Tahoma", 8, FontStyle.Bold);
            SizeF RequiredSize = BadgeGraphics.MeasureString(text, BadgeFont);
            BadgeGraphics.SmoothingMode = SmoothingMode.AntiAlias;
            BadgeGraphics.DrawImage(inputImage, new Point(0, 0));
            // The ellipse sits in the bottom-right corner with a 1 px right and 2 px bottom
            // margin: text measuring 20x13 on a 100x80 image places it at (74,64), size 25x14.
            Rectangle Badgeball = new Rectangle((int)(inputImage.Width - (RequiredSize.Width + 6)), (int)(inputImage.Height - (RequiredSize.Height + 3)), (int)RequiredSize.Width + 5, (int)RequiredSize.Height + 1);
            BadgeGraphics.FillEllipse(new SolidBrush(BadgeColor), Badgeball);
            // The text rectangle moves down one pixel before the white text is centered in it.
            Badgeball.Y += 1;
            BadgeGraphics.DrawString(text, BadgeFont, Brushes.White, Badgeball, BadgeStringFormat);
            BadgeFont = null;
            BadgeStringFormat = null;
            return BadgedImage;
        }

        public static void DrawDropShadow(Graphics g, Rectangle bounds)
        {
            // The shadow is 5 px thick, lies outside the right and bottom edges, and starts 7 px
            // (width plus offset) in from the top and left; bounds (10,10,100,50) give a bottom
            // strip at x 17, y 60, 93 wide, and a right strip at x 110, y 17, 43 tall.
            int shadowWidth = 5;
            int shadowOffset = 2;
            System.Drawing.Image DownLeftImage = CYRINO.Imaging.Properties.Resources.tshadowdownleft;
            System.Drawing.Image DownRightImage = CYRINO.Imaging.Properties.Resources.tshadowdownright;
            Bitmap DownImage = CYRINO.Imaging.Properties.Resources.tshadowdown;
            Bitmap RightImage = CYRINO.Imaging.Properties.Resources.tshadowright;
            System.Drawing.Image TopRightImage = CYRINO.Imaging.Properties.Resources.tshadowtopright;

            TextureBrush Right = new TextureBrush(RightImage, WrapMode.Tile);
            TextureBrush Down = new TextureBrush(DownImage, WrapMode.Tile);

            Down.ResetTransform();
            Right.ResetTransform();

            // Moving each brush origin ties the tiled texture to the far edges of bounds instead
            // of the Graphics origin, so the pattern lines up wherever bounds is placed.
            Down.TranslateTransform(0, bounds.Y + bounds.Height - shadowWidth);
            Right.TranslateTransform(bounds.X + bounds.Width - shadowWidth, 0);

            Rectangle bottom = new Rectangle(bounds.X + shadowWidth + shadowOffset, bounds.Y + bounds.Height, bounds.Width - (shadowWidth + shadowOffset), shadowWidth);
            Rectangle right = new Rectangle(bounds.X + bounds.Width, bounds.Y + shadowWidth + shadowOffset, shadowWidth, bounds.Height - (shadowWidth + shadowOffset));

            g.FillRectangle(Down, bottom);
            g.FillRectangle(Right, right);
            // Corner pieces fill the gaps the strips leave: for the bounds above, top-right at
            // (110,12), bottom-right at (110,60) and bottom-left at (12,60).
            g.DrawImage(TopRightImage, new Rectangle(bounds.X + bounds.Width, bounds.Y + shadowOffset, shadowWidth, shadowWidth));
            g.DrawImage(DownRightImage, new Rectangle(bounds.X + bounds.Width, bounds.Y + bounds.Height, shadowWidth, shadowWidth));
            g.DrawImage(DownLeftImage, new Rectangle(bounds.X + shadowOffset, bounds.Y + bounds.Height, shadowWidth, shadowWidth));
        }
        #endregion
    }

}
