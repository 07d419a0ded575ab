/*
 * A Rectangle-derived text entity that adds content, font, colour, alignment, rotation and display
 * flags. It exposes the editable ones to a property grid through Browsable and DisplayName, scales
 * its font with vertical scaling, and measures its bounds through ToGDI.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// Represents an entity in 3D space
    /// </summary>
    [DisplayName("Text")]
    public class Text : Rectangle, IConnectable
    {
        /// <summary>
        /// New text starts as black Arial at size 1; Scale skips the font when it is null.
        /// </summary>
        public Text(int id) : base(id)
        {
            Font = new Font("Arial", 1);
            Color = Color.Black;
        }

        public Text(int id, string content) : base(id)
        {
            Font = new Font("Arial", 1);
            Color = Color.Black;
            Content = content;
        }

        private Text() //Needed for json deserialization
        {
        }

        [Browsable(true)]
        [DisplayName("Text")]
        public string Content { get; set; }
        public Font Font { get; set; }

        [Browsable(true)]
        [DisplayName("Color")]
        public override Color Color { get; set; }

        [Browsable(true)]
        [DisplayName("Horizontal Align")]
        public HAlign HorizontalAlignment { get; set; }

        [Browsable(true)]
        [DisplayName("Vertical Align")]
        public VAlign VerticalAlignment { get; set; }

        [Browsable(true)]
        [DisplayName("Location")]
        public override Vector3 Basepoint { get; set; }

        [Browsable(false)]
        public TextRotation Rotation { get; set; }

        [Browsable(false)]
        [DisplayName("Screen Locked")]
        public bool IsScreenLocked { get; set; }

        [Browsable(true)]
        [DisplayName("Wipeout")]
        public bool HasWipeout { get; set; }

        [Browsable(true)]
        [ReadOnly(true)]
        [System.ComponentModel.Category("DEBUG")]
        public int ConnectionID { get; set; }

        public enum HAlign { Left, Center, Right, Default = Left }
        /// <summary>
        /// Default aliases Bottom, but an unset VerticalAlignment holds 0, which is Top; for HAlign
        /// the alias and the zero value are both Left.
        /// </summary>
        public enum VAlign { Top, Center, Bottom, Default = Bottom }
        public enum TextRotation { None, Vertical90, Vertical270 }

        /// <summary>
        /// The geometry scales in both axes, but the font is rebuilt from its family with its size
        /// multiplied by yScale only; xScale 2 with yScale 0.5 turns size 10 into 5.
        /// </summary>
        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
            base.Scale(basepoint, xScale, yScale);
            if (Font != null)
            {
                Font = new Font(Font.FontFamily, Font.Size * (float)yScale);
            }
        }

        public Rectangle GetBounds()
        {
            // Measures the text through ToGDI and stores the result in the bounds field before
            // returning Bounds.
            bounds = ToGDI.MeasureString(this, 1);
            return Bounds;
        }

    }

}
