/*
 * A font picker that rebuilds a Font from the family list, the size box and the Bold and Italic
 * toggles whenever one of them changes, and hands the result to FontPanelChanged subscribers.
 * SetFontToPanel loads an existing font into the same controls.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public partial class FontPanel : UserControl
    {
        protected TextHelper textHelper1;

        public delegate void FontChangedHandler(Font fnt);
        public event FontChangedHandler FontPanelChanged;


        public FontPanel()
        {
            InitializeComponent();
        }

        public FontPanel(IXRARIX.Project.ApplicationSettings settings)
        {
            InitializeComponent();
            textHelper1 = new TextHelper(txtSize, true);
            textHelper1.MinValue = 0.001F;
            textHelper1.MaxValue = 100;

            // The family list holds the name of each installed font family.
            foreach (FontFamily f in FontFamily.Families)
            {
                cmbFamily.Items.Add(f.Name);
            }

            this.BackColor = settings.PanelBackground;

            cmbFamily.SelectedIndexChanged += CmbFamily_SelectedIndexChanged;
            txtSize.LostFocus += TxtSize_LostFocus;
        }

        private void TxtSize_LostFocus(object sender, EventArgs e)
        {
            UpdateFont();
        }

        private void CmbFamily_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateFont();
        }


        /// <summary>
        /// Bold and Italic combine as flags, so "12.5" with both checked yields a 12.5-point bold
        /// italic font; size text that does not parse, or is 0 or less, returns without raising the
        /// event.
        /// </summary>
        void UpdateFont()
        {
            FontStyle fntStyle = FontStyle.Regular;
            if (btnBold.Checked)
            {
                fntStyle = FontStyle.Bold;
            }
            if (btnItalic.Checked)
            {
                fntStyle = fntStyle | FontStyle.Italic;
            }

            float size;
            if (!float.TryParse(txtSize.Text, out size) || size <= 0)
            {
                return;
            }

            Font fnt = new Font(cmbFamily.Text, size, fntStyle);
            
            if (FontPanelChanged != null)
            {
                FontPanelChanged(fnt);
            }
        }

        /// <summary>
        /// Size is filled before the family, so if choosing the family raises SelectedIndexChanged,
        /// UpdateFont already reads the new size; Bold and Italic are set last.
        /// </summary>
        public void SetFontToPanel(Font font)
        {
            txtSize.Text = font.Size.ToString();
            cmbFamily.Text = font.FontFamily.Name;
            btnBold.Checked = (font.Bold == true);
            btnItalic.Checked = font.Italic;
        }


        private void cmbSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateFont();
        }

        /// <summary>
        /// Rebuilds the font from both toggles' current Checked states.
        /// </summary>
        private void btnBold_Click(object sender, EventArgs e)
        {
            UpdateFont();
        }

        private void btnItalic_Click(object sender, EventArgs e)
        {
            UpdateFont();
        }
    }
}
