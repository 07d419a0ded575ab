/*
 * Computes a dirt-depreciation factor from four checkbox lists and reports it through
 * FactorSelected as a whole-number percentage. Checking a row selects it, and each selection
 * change rewrites that list's checks so only the selected row stays checked, then recalculates.
 * Once every one of the four lists has a checked row, the first three pick a letter from a lookup
 * table, the fourth gives a time in months, and the letter's A and B constants feed an exponential
 * decay.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;

namespace LightLossFactorForm
{
    public partial class DirtDepreciationNonIndustrial : UserControl
    {
        public delegate void OnFactorSelect(int Factor);
        public event OnFactorSelect FactorSelected;
        /// <summary>
        /// Set while ManageCheckboxes rewrites checks, so list_ItemChecked does not turn those
        /// programmatic checks back into selections.
        /// </summary>
        private bool suspendEvents;

        public DirtDepreciationNonIndustrial()
        {
            InitializeComponent();

            // State image 0 is the unchecked picture and 1 the checked one; all four lists share
            // this single image list.
            ImageList images = new ImageList();
            images.ImageSize = new Size(16, 16);
            images.Images.Add(Properties.Resources.unchecked_gray);
            images.Images.Add(Properties.Resources._checked);

            listCIE.StateImageList = images;
            listEnvironment.StateImageList = images;
            listVentilation.StateImageList = images;
            listCleaning.StateImageList = images;
        }

        /// <summary>
        /// Whichever list raised it, each of the four lists has its single column stretched to that
        /// list's own width.
        /// </summary>
        private void list_Resize(object sender, EventArgs e)
        {
            listCIE.Columns[0].Width = listCIE.Width;
            listEnvironment.Columns[0].Width = listEnvironment.Width;
            listVentilation.Columns[0].Width = listVentilation.Width;
            listCleaning.Columns[0].Width = listCleaning.Width;
        }

        /// <summary>
        /// Makes the checked rows of one list match its selected rows; since MultiSelect is off,
        /// this leaves at most one checked row.
        /// </summary>
        private void ManageCheckboxes(ListViewEx list)
        {

            suspendEvents = true;

            //First pass, uncheck everything
            foreach (ListViewItem item in list.CheckedItems)
            {
                item.Checked = false;
            }

            //Second pass, check what's selected
            foreach (ListViewItem item in list.SelectedItems)
            {
                item.Checked = true;
            }

            suspendEvents = false;
            // Recalculation runs only after suspendEvents is cleared, once the checks are
            // consistent.
            LDDCalc();
        }

        //Take our selections and determine what the LDD value is
        private void LDDCalc()
        {
            int[] selIndex = new int[]{0,0,0,0};
            ListViewEx[] lists = new ListViewEx[] { listCIE, listEnvironment, listVentilation, listCleaning };

            //Check that all have been selected
            int selCount = 0;
            // Only the first checked row of each list is used, and selCount counts lists that have
            // one, so a result needs all four.
            for (int i = 0; i < lists.Length; i++)
            {
                foreach (ListViewItem lvi in lists[i].CheckedItems)
                {
                    selIndex[i] = lvi.Index;
                    selCount++;
                    break;
                }
            }

            if (selCount == 4)
            {
                // The cleaning row index maps to months, e.g. index 1 gives (1 + 1) * 6 = 12.
                double lddValue = LDD(LetterDesignations(selIndex[0], selIndex[1], selIndex[2]), (selIndex[3] + 1) * 6);
                // Example: letter "w" at 12 months gives exp(-0.024 * 12^0.44) ≈ 0.931, which is
                // sent as 93.
                FactorSelected( (int)Math.Round(lddValue*100,0)); //Maintain as integer..vestigial from XLS
            }
        }

        private void list_SelectedIndexChanged(object sender, EventArgs e)
        {
            
        }

        private void list_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            ManageCheckboxes((ListViewEx)sender);
        }

        protected double LDD(string letter, double t)
        {
            double[] ABFactors = ABFactorsFromLetter(letter);
            // Returns exp(-A * t^B); a letter without an entry gets A = 0 and so a result of 1.
            return Math.Exp(-ABFactors[0] * Math.Pow(t, ABFactors[1]));
        }

        protected double[] ABFactorsFromLetter(string letter)
        {
            switch (letter)
            {
                case "w":
                    return new double[] { 0.024, 0.44 };
                case "x":
                    return new double[] { 0.018, 0.7 };
                case "xy":
                    return new double[] { 0.037, 0.586 };
                case "y":
                    return new double[] { 0.059, 0.535 };
                case "z":
                    return new double[] { 0.044, 0.785 };
                default:
                    return new double[] { 0, 0 };
            }
        }

        protected string LetterDesignations(int cie, int environment, int ventilation)
        {
            string[][] letters = new string[6][];

            letters[0] = new string[] { "w", "w", "w", "x", "x" };
            letters[1] = new string[] { "w", "w", "w", "x", "x" };
            letters[2] = new string[] { "xy", "xy", "xy", "y", "y" };
            letters[3] = new string[] { "x", "x", "x", "y", "y" };
            letters[4] = new string[] { "z", "z", "z", "z", "z" };
            letters[5] = new string[] { "y", "y", "y", "y", "y" };

            // Rows pair environment with ventilation: environment 1 and ventilation 0 give row 2,
            // and cie 3 then picks "y".
            int factorIndex = (environment * 2) + ventilation;

            return letters[factorIndex][cie];
        }

        private void list_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (!suspendEvents)
            {
                // Only checking, not unchecking, moves the selection; that selection change then
                // reaches ManageCheckboxes.
                if (e.Item.Checked)
                    e.Item.Selected = true;
            }
        }
    }
}
