/*
 * Rectangle shape that holds an image along with transparency, fade and source-file settings.
 * Width and Length are kept in private fields: setting Width keeps the current aspect ratio,
 * setting Length does not, and Scale changes both fields directly by the X and Y factors. Fade is
 * clamped to 0 through 0.95, and FadePercent exposes it as a whole percentage.
 */
using System;
using System.ComponentModel;
using System.Drawing;

namespace IXRARIX.BaseDesigner.Drawing
{
    [DisplayName("Image")]
    public class ImageFrame : Rectangle
    {
        private double _width, _length;
        private double _fade;
        public ImageFrame(int id) : base(id)
        {
        }
        private ImageFrame() { }

        [Browsable(false)]
        public bool Symbol { get; set; }

        [Browsable(false)]
        public Image File { get; set; }

        [Browsable(false)]
        [DisplayName("File")]
        public string Filename { get; set; }

        [Browsable(true)]
        [DisplayName("Use Transparency")]
        public bool UseTransparency { get; set; }

        [Browsable(false)]
        [DisplayName("DPI used in Rasterization")]
        public int DPI { get; set; } // If PDF these values are needed to reconvert from image 

        [Browsable(false)]
        [DisplayName("Source PDF")]
        public string SourcePDFFile { get; set; }

        [Browsable(false)]
        [DisplayName("Color")]
        public override System.Drawing.Color Color { get; set; }

        [Browsable(true)]
        [DisplayName("Location")]
        [Editor("3d", "")]
        public override Vector3 Basepoint { get; set; }

        [Browsable(true)]
        [DisplayName("Orientation")]
        public override double Orientation
        {
            get
                => base.Orientation;
            set
                => base.Orientation = value;
        }

        [Browsable(true)]
        [DisplayName("Scale")]
        public double ShapeScale
        {
            get { return _shapescale; }
            // Zero or negative values are ignored, so the previous scale is kept.
            set
            {
                if (value > 0)
                {
                    _shapescale = value;
                }
            }
        }
        [Browsable(true)]
        [DisplayName("Width")]
        public override double Width
        {
            get { return _width; }
            set
            {
                // The ratio is taken before the change: width 4 and length 2 with a new width of 8
                // give length 4. While _width is 0 the ratio is NaN or infinite, so in that case
                // set Length after Width.
                double ratio = _length / _width;
                _width = value;
                _length = _width * ratio;
            }
        }
        [Browsable(false)]
        [DisplayName("Height")]
        public override double Length
        {
            get { return _length; }
            set
            {
                _length = value;
            }
        }
        [Browsable(false)]
        [DisplayName("Fade2")]
        public double Fade
        {
            get { return _fade; }
            set
            {
                _fade = Math.Max(Math.Min(value, 0.95), 0);
            }
        }

        [Browsable(true)]
        [DisplayName("Fade")]
        [Editor("numericupdown", "0,95,5")]
        public int FadePercent
        {
            get { return (int)(_fade * 100); }
            // Setting 50 gives Fade 0.5, while 120 becomes 1.2 and is clamped to 0.95; the getter
            // truncates toward zero.
            set { Fade = value / 100.0; }
        }

        /// <summary>
        /// Writes the fields directly, so unequal factors change the aspect ratio and bypass the
        /// Width setter's ratio lock; ShapeScale is left as it is.
        /// </summary>
        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
            Basepoint = ScalePoint2D(basepoint, Basepoint, xScale, yScale);
            _width *= xScale;
            _length *= yScale;
        }
    }
}
