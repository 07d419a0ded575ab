/*
 * Switches among three dirt-depreciation panels (non-industrial, industrial, outdoor) with three
 * radio-style check boxes, and relays whichever factor the visible panel reports. All three panels
 * share one table cell under the check boxes, so only one is shown at a time. Each panel's
 * FactorSelected is routed through LuminaireDirtDepreciation to this control's own FactorSelected
 * event.
 */
using System;
using System.Windows.Forms;

namespace LightLossFactorForm
{
    public partial class DirtDepreciationControl : UserControl
    {
        DirtDepreciationNonIndustrial lddNon;
        ldd_IndustrialHardCode industrial;
        ldd_outdoor outdoor;

        public DirtDepreciationControl()
        {
            InitializeComponent();
            // The non-industrial panel starts visible because the designer starts with chkNon
            // checked; the other two panels are hidden right after they are added.
            lddNon = new DirtDepreciationNonIndustrial();
            lddNon.FactorSelected += LuminaireDirtDepreciation;
            this.lddNon.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lddNon.Margin = new System.Windows.Forms.Padding(0);
            // Spans all three columns of row 1 so the panel fills the width beneath the check-box
            // row.
            this.tableLayoutPanel1.SetColumnSpan(this.lddNon, 3);
            this.tableLayoutPanel1.Controls.Add(this.lddNon, 0, 1);

            industrial = new ldd_IndustrialHardCode();
            industrial.FactorSelected += LuminaireDirtDepreciation;
            this.industrial.Dock = System.Windows.Forms.DockStyle.Fill;
            this.industrial.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanel1.SetColumnSpan(this.industrial, 3);
            this.tableLayoutPanel1.Controls.Add(this.industrial, 0, 1);
            industrial.Hide();

            outdoor = new ldd_outdoor();
            outdoor.FactorSelected += LuminaireDirtDepreciation;
            this.outdoor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.outdoor.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanel1.SetColumnSpan(this.outdoor, 3);
            this.tableLayoutPanel1.Controls.Add(this.outdoor, 0, 1);
            outdoor.Hide();
        }

        private void chkIndustrial_CheckedChanged(object sender, EventArgs e)
        {
            // Only the checked transition is acted on, so unchecking the other two boxes below
            // raises their CheckedChanged without re-entering this logic.
            if (chkIndustrial.Checked)
            {
                outdoor.Hide();
                lddNon.Hide();
                industrial.Show();

                chkNon.Checked = false;
                chkOutdoor.Checked = false;
            }
        }

        public delegate void OnFactorSelect(int Factor);

        public event OnFactorSelect FactorSelected;

        /// <summary>
        /// Passes a factor on unchanged; for example, a 90 from the outdoor panel reaches this
        /// control's subscribers as 90.
        /// </summary>
        protected void LuminaireDirtDepreciation(int Factor)
        {
            FactorSelected(Factor);
        }

        private void chkNon_CheckedChanged(object sender, EventArgs e)
        {
            if (chkNon.Checked)
            {
                outdoor.Hide();
                lddNon.Show();
                industrial.Hide();

                chkIndustrial.Checked = false;
                chkOutdoor.Checked = false;
            }
        }

        private void chkOutdoor_CheckedChanged(object sender, EventArgs e)
        {
            if (chkOutdoor.Checked)
            {
                outdoor.Show();
                lddNon.Hide();
                industrial.Hide();

                chkIndustrial.Checked = false;
                chkNon.Checked = false;
            }

        }
    }
}
