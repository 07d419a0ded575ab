/*
 * Hosts two depreciation pickers on tabs, keeps each one's latest percent in lld and ldd, and
 * recomputes the displayed product whenever either reports a pick. ShowLightLossDialog shows the
 * form modally. OK raises FactorSelected with the product and closes the form. Cancel or Escape
 * closes it without raising the event, and the caller gets 0.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LightLossFactorForm
{
    /// <summary>
    /// The light loss factor dialog: lamp lumen depreciation (LampLumens) times luminaire dirt
    /// depreciation (DirtDepreciationControl), both picked in percent.
    /// </summary>
    public class frmMain : Form
    {
        /// <summary>
        /// Unlike the pickers' events, this one carries the combined fraction, such as 0.765, not a
        /// percent.
        /// </summary>
        public delegate void OnFactorSelect(double Factor);
        public event OnFactorSelect FactorSelected;

        /// <summary>
        /// Both start at 100, so until a tab reports a pick the factor is 1.
        /// </summary>
        private int lld = 100, ldd = 100;
        private Label lblFactor;

        public frmMain()
        {
            Text = "Light Loss Factor";
            ClientSize = new Size(760, 500);
            StartPosition = FormStartPosition.CenterParent;

            LampLumens lampLumens = new LampLumens { Name = "lampLumens", Dock = DockStyle.Fill };
            // Each picker's event overwrites its own percent, so a later pick on a tab replaces
            // the earlier one.
            lampLumens.FactorSelected += f => { lld = f; UpdateFactor(); };
            DirtDepreciationControl dirt = new DirtDepreciationControl { Name = "dirtDepreciation", Dock = DockStyle.Fill };
            dirt.FactorSelected += f => { ldd = f; UpdateFactor(); };

            TabControl tabs = new TabControl { Dock = DockStyle.Fill };
            tabs.TabPages.Add("Lamp Lumen Depreciation");
            tabs.TabPages[0].Controls.Add(lampLumens);
            tabs.TabPages.Add("Luminaire Dirt Depreciation");
            tabs.TabPages[1].Controls.Add(dirt);

            Panel bottom = new Panel { Dock = DockStyle.Bottom, Width = 760, Height = 36 };
            lblFactor = new Label { Name = "lblFactor", AutoSize = true, Location = new Point(8, 10) };
            Button btnOK = new Button { Name = "btnOK", Text = "OK", Anchor = AnchorStyles.Right | AnchorStyles.Top, Location = new Point(590, 6) };
            btnOK.Click += (s, e) =>
            {
                if (FactorSelected != null) FactorSelected(Factor);
                DialogResult = DialogResult.OK;
            };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Right | AnchorStyles.Top, Location = new Point(675, 6) };
            bottom.Controls.AddRange(new Control[] { lblFactor, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;

            // Tabs are added before the bottom panel so the panel docks to the bottom edge first
            // and the tabs fill the rest.
            Controls.Add(tabs);
            Controls.Add(bottom);
            // Sets the label before any pick, reading LLD 100% × LDD 100% = 1.
            UpdateFactor();
        }

        /// <summary>LLD × LDD as a fraction.</summary>
        public double Factor
        {
            // Example: 85 and 90 give 0.85 * 0.90 = 0.765, which the label shows as 0.765 through
            // the 0.### format.
            get { return lld / 100.0 * ldd / 100.0; }
        }

        private void UpdateFactor()
        {
            lblFactor.Text = String.Format("Light loss factor = LLD {0}% × LDD {1}% = {2:0.###}", lld, ldd, Factor);
        }

        /// <summary>
        /// Shows the dialog modally over the host window and returns the factor chosen, or 0 when
        /// it is cancelled.
        /// </summary>
        public double ShowLightLossDialog(IntPtr handle)
        {
            // A non-zero host handle is wrapped so it can serve as the IWin32Window owner; with
            // IntPtr.Zero the dialog has no explicit owner.
            DialogResult result = handle == IntPtr.Zero ? ShowDialog() : ShowDialog(new WindowWrapper(handle));
            return result == DialogResult.OK ? Factor : 0;
        }
    }
}
