/*
 * Drives the light-loss-factor dialog through its COM wrapper. A WinForms timer fills in the form
 * once it is shown, and the test checks the factor ShowForm returns against the value raised by
 * FactorSelected. The collection attribute keeps it from running in parallel with other tests in
 * the same collection.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using CYRINO.Tests.LightLossFactorFormTests;
using Xunit;

namespace CYRINO.Tests.WellaRaTests
{
    [Collection("LightLossFactor dialog")]
    public class LLFformComTests
    {
        [Fact]
        public void ShowFormReturnsTheFactorChosenAndRaisesFactorSelected()
        {
            var com = new WellaRa.LLFformCOM();
            double raised = 0;
            com.FactorSelected += f => raised = f;
            // The user's part: once the dialog is up, pick a lamp and a dirt category, then OK.
            var timer = new Timer { Interval = 100 };
            // Tick is raised through this thread's message loop, so it can only fire while
            // ShowForm is pumping messages; stopping the timer first makes the selections happen
            // once.
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.OfType<LightLossFactorForm.frmMain>().FirstOrDefault();
                if (form == null || !form.Visible) return;
                timer.Stop();
                LightLossControlTests.Pick(form, "listLamps", "High Pressure Sodium");
                LightLossControlTests.Pick(form, "listLampDetail", "High end of range");
                // The CIE, environment, ventilation and cleaning lists are on the second tab, so
                // it is selected before they are picked.
                LightLossControlTests.All(form).OfType<TabControl>().Single().SelectedIndex = 1;
                LightLossControlTests.Pick(form, "listCIE", "Direct");
                LightLossControlTests.Pick(form, "listEnvironment", "Clean");
                LightLossControlTests.Pick(form, "listVentilation", "Other");
                LightLossControlTests.Pick(form, "listCleaning", "12 Months");
                ((Button)form.Controls.Find("btnOK", true)[0]).PerformClick();
            };
            timer.Start();

            double factor = com.ShowForm(IntPtr.Zero);

            // LLD 80 % x LDD 93 % (letter "w" at 12 months)
            Assert.Equal(0.8 * 0.93, factor, 6);
            // The event must carry exactly the value ShowForm returns.
            Assert.Equal(factor, raised);
        }
    }
}
