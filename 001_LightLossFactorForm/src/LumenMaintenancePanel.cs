/*
 * Collects test-hour and lumen-maintenance readings in a grid and refits them through the single
 * update method after every committed cell edit and every change of the projected hours. update
 * parses the valid rows, picks the fitting window from the longest test time, fits the log-linear
 * model, writes the result label and raises FactorSelected with a whole percent. When the fit
 * cannot be made, only the label changes and no event is raised.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;

namespace LightLossFactorForm
{
    /// <summary>
    /// LM-80 data entry with a TM-21 projection: ln(maintenance) = ln(B) - alpha * t is fitted by
    /// least squares over the last 5000 hours of the test (the last half past 10000 hours, never
    /// before 1000 hours), and B * exp(-alpha * t) at the projection time, capped at six times the
    /// test duration, is raised as the lumen depreciation percent.
    /// </summary>
    public class LumenMaintenancePanel : UserControl
    {
        /// <summary>
        /// Carries the projected maintenance as a rounded whole percent, such as 67, not as a
        /// fraction.
        /// </summary>
        public delegate void OnFactorSelect(int Factor);
        public event OnFactorSelect FactorSelected;

        private DataGridView gridData;
        private NumericUpDown numHours;
        private Label lblResult;

        public LumenMaintenancePanel()
        {
            gridData = new DataGridView { Name = "gridData", Dock = DockStyle.Fill, BackgroundColor = System.Drawing.Color.White, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
            gridData.Columns.Add("colHours", "Test Hours");
            gridData.Columns.Add("colMaintenance", "Lumen Maintenance (%)");
            gridData.CellValueChanged += (s, e) => update();

            FlowLayoutPanel bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 30 };
            bar.Controls.Add(new Label { Text = "Projected hours:", AutoSize = true, Margin = new Padding(3, 6, 3, 0) });
            // Value is set inside the initializer, before ValueChanged is subscribed, so
            // construction runs no fit; the box allows 0 to 1,000,000 hours in steps of 1000.
            numHours = new NumericUpDown { Name = "numHours", Maximum = 1000000, Increment = 1000, Value = 50000, Width = 90 };
            numHours.ValueChanged += (s, e) => update();
            bar.Controls.Add(numHours);
            lblResult = new Label { Name = "lblResult", AutoSize = true, Margin = new Padding(12, 6, 3, 0) };
            bar.Controls.Add(lblResult);

            // The grid is added before the bottom bar so the bar claims the bottom edge and the
            // grid fills what remains.
            Controls.Add(gridData);
            Controls.Add(bar);
            Size = new System.Drawing.Size(568, 383);
        }

        public void update()
        {
            List<double[]> data = new List<double[]>();
            foreach (DataGridViewRow row in gridData.Rows)
            {
                double t, m;
                // A row counts only when both cells parse in the current culture and the reading
                // is above zero, since its logarithm is taken; a reading of 95 is kept as 0.95.
                if (!row.IsNewRow && double.TryParse(Convert.ToString(row.Cells[0].Value), NumberStyles.Float, CultureInfo.CurrentCulture, out t)
                    && double.TryParse(Convert.ToString(row.Cells[1].Value), NumberStyles.Float, CultureInfo.CurrentCulture, out m) && m > 0)
                    data.Add(new[] { t, m / 100.0 });
            }
            // Duration is the largest test time among the kept rows, 0 when there are none.
            double duration = 0;
            foreach (double[] p in data)
                duration = Math.Max(duration, p[0]);
            // Fit window start: a 9000-hour test starts at 4000, a 12000-hour test at 6000, and a
            // 3000-hour test at 1000 instead of -2000.
            double start = Math.Max(1000, duration > 10000 ? duration / 2 : duration - 5000);

            double n = 0, sx = 0, sy = 0, sxx = 0, sxy = 0;
            foreach (double[] p in data)
            {
                if (p[0] < start) continue;
                double y = Math.Log(p[1]);
                n++; sx += p[0]; sy += y; sxx += p[0] * p[0]; sxy += p[0] * y;
            }
            // Fewer than two points in the window, or points all at one time, leave the slope
            // denominator zero.
            if (n < 2 || n * sxx - sx * sx == 0)
            {
                lblResult.Text = "Enter LM80 data";
                return;
            }
            // alpha is the negated slope of ln(maintenance) against hours, so falling readings
            // give a positive alpha; b is exp of the intercept (sy - slope * sx) / n.
            double alpha = -(n * sxy - sx * sy) / (n * sxx - sx * sx);
            double b = Math.Exp((sy + alpha * sx) / n);
            double hours = Math.Min((double)numHours.Value, 6 * duration);
            // Example: readings of 95% at 6000 h and 92% at 10000 h give alpha of about 8.02e-6;
            // at 50000 h (under the 60000 cap) that is 0.92 * exp(-alpha * 40000) ≈ 0.667, shown
            // as 67%.
            int percent = (int)Math.Round(b * Math.Exp(-alpha * hours) * 100, 0);
            lblResult.Text = String.Format("Lumen maintenance at {0:N0} hours: {1}%", hours, percent);
            FactorSelected(percent);
        }
    }
}
