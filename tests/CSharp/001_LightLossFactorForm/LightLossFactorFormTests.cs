/*
 * Drives the light-loss factor controls as a user would: each test docks one control in a shown
 * form, picks list rows by their text or ticks check boxes, and keeps the last integer its
 * FactorSelected event carried. The expected factors are percentages, worked out in the comments
 * from the depreciation formulas and their constants. The Collection attribute puts the class in a
 * named xUnit collection, and xUnit runs no two tests of one collection in parallel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using LightLossFactorForm;
using Xunit;

namespace CYRINO.Tests.LightLossFactorFormTests
{
    /// <summary>
    /// factor starts at 0 in each test, so a control that never raises FactorSelected fails the
    /// final assert rather than passing silently.
    /// </summary>
    [Collection("LightLossFactor dialog")]
    public class LightLossControlTests
    {
        /// <summary>
        /// Depth-first walk that yields each child and then all of its descendants, so controls
        /// nested in panels and tables are found; the control passed in is not itself included.
        /// </summary>
        internal static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        // Picks a row the way a click does: the list raises its selection events.
        internal static void Pick(Control c, string list, string text) =>
            All(c).OfType<ListView>().First(l => l.Name == list).Items.Cast<ListViewItem>().First(i => i.Text.Trim() == text).Selected = true;

        /// <summary>
        /// Showing the form creates the window handles the docked control needs; the callers' using
        /// blocks dispose the form, which closes it and its controls.
        /// </summary>
        private static Form Host(Control c)
        {
            var form = new Form { Width = 800, Height = 500 };
            c.Dock = DockStyle.Fill;
            form.Controls.Add(c);
            form.Show();
            return form;
        }

        [Fact]
        public void LampTypeDetailRaisesItsLumenDepreciation()
        {
            var lamps = new LampLumens();
            int factor = 0;
            // The handler overwrites factor on every event, so the assert sees only the value from
            // the last pick.
            lamps.FactorSelected += f => factor = f;
            using (Host(lamps))
            {
                Pick(lamps, "listLamps", "Metal Halide");
                Pick(lamps, "listLampDetail", "Quartz arc tube probe start magnetic ballast");
            }
            Assert.Equal(50, factor);
        }

        [Fact]
        public void Lm80RowOpensTheLumenMaintenancePanelWhoseTm21ProjectionIsRaised()
        {
            var lamps = new LampLumens();
            int factor = 0;
            lamps.FactorSelected += f => factor = f;
            using (Host(lamps))
            {
                Pick(lamps, "listLamps", "LED");
                Pick(lamps, "listLampDetail", "Enter LM80 Data");
                // Single() also asserts that picking the LM80 row added exactly one
                // LumenMaintenancePanel directly to the control's own Controls.
                var panel = lamps.Controls.OfType<LumenMaintenancePanel>().Single();
                var grid = (DataGridView)All(panel).First(x => x.Name == "gridData");
                for (int h = 1000; h <= 6000; h += 1000) // 100 % * exp(-1e-5 * h)
                    grid.Rows.Add(h.ToString(), (100 * Math.Exp(-1e-5 * h)).ToString("R"));
                // The rows are added by code, so update() is called to compute the projection from
                // the grid and raise the factor.
                panel.update();
            }
            // 50000 h asked, capped at 6 x 6000 h of test: exp(-0.36) = 0.698
            Assert.Equal(70, factor);
        }

        [Fact]
        public void NonIndustrialDirtDepreciationFollowsCategoryEnvironmentVentilationAndTime()
        {
            // The expected value traces as 12^0.535 ≈ 3.78, 0.059 × 3.78 ≈ 0.223 and e^-0.223 ≈
            // 0.80, so FactorSelected must carry 80.
            var ldd = new DirtDepreciationNonIndustrial();
            int factor = 0;
            ldd.FactorSelected += f => factor = f;
            using (Host(ldd))
            {
                Pick(ldd, "listCIE", "Semi-Indirect");
                Pick(ldd, "listEnvironment", "Moderate");
                Pick(ldd, "listVentilation", "Open / Unventilated");
                Pick(ldd, "listCleaning", "12 Months");
                var grid = (TableLayoutPanel)All(ldd).First(x => x.Name == "tableLayoutPanel1");
                Assert.Equal(3, grid.GetColumn(All(ldd).First(x => x.Name == "listCleaning"))); // the last of four columns
            }
            // letter "y": A = 0.059, B = 0.535, t = 12 months
            Assert.Equal((int)Math.Round(Math.Exp(-0.059 * Math.Pow(12, 0.535)) * 100), factor);
        }

        [Fact]
        public void IndustrialTableGivesTheFactorOfCategoryEnvironmentAndInterval()
        {
            // The expected value traces as 0.5^0.7 ≈ 0.616, 0.184 × 0.616 ≈ 0.113 and e^-0.113 ≈
            // 0.893, so FactorSelected must carry 89.
            var ldd = new ldd_IndustrialHardCode();
            int factor = 0;
            ldd.FactorSelected += f => factor = f;
            using (Host(ldd))
            {
                ((ItemPanel)All(ldd).First(x => x.Name == "itemPanel2")).Items.OfType<CheckBoxItem>().First(i => i.Text == "III").Checked = true;
                ((ItemPanel)All(ldd).First(x => x.Name == "itemPanel3")).Items.OfType<CheckBoxItem>().First(i => i.Text == "Dirty").Checked = true;
                Pick(ldd, "listCleaning", "6 Months");
            }
            // category III, Dirty: a = 0.184, b = 0.7, t = 6 months = 0.5 years
            Assert.Equal((int)Math.Round(Math.Exp(-0.184 * Math.Pow(0.5, 0.7)) * 100), factor);
        }

        [Fact]
        public void DirtDepreciationControlSwitchesToTheIndustrialAndOutdoorPanels()
        {
            // The three check boxes act as one choice: ticking one must untick the others and show
            // only its own panel, and the factor picked in the outdoor panel must reach the outer
            // control's FactorSelected.
            var dirt = new DirtDepreciationControl();
            int factor = 0;
            dirt.FactorSelected += f => factor = f;
            using (Host(dirt))
            {
                // ToDictionary throws if two check boxes share a Name, which would also fail the
                // test.
                var chk = All(dirt).OfType<DevComponents.DotNetBar.Controls.CheckBoxX>().ToDictionary(c => c.Name);
                chk["chkIndustrial"].Checked = true;
                Assert.True(All(dirt).OfType<ldd_IndustrialHardCode>().Single().Visible);
                Assert.False(All(dirt).OfType<DirtDepreciationNonIndustrial>().Single().Visible);
                Assert.False(chk["chkNon"].Checked);

                chk["chkOutdoor"].Checked = true;
                var outdoor = All(dirt).OfType<ldd_outdoor>().Single();
                Assert.True(outdoor.Visible);
                Assert.False(All(dirt).OfType<ldd_IndustrialHardCode>().Single().Visible);
                Assert.False(chk["chkIndustrial"].Checked);
                Pick(outdoor, "listProtection", "IP6X");
                Pick(outdoor, "listPollution", "Low");
                Pick(outdoor, "listCleaning", "24 Months");
            }
            Assert.Equal(91, factor);
        }
    }
}
