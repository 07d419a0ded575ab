/*
 * Shows three single-select lists whose item positions index the factors table, one axis each.
 * Every selection change rechecks all three lists. Once each has a selection, it raises
 * FactorSelected with the table entry; a change that leaves any list without a selection raises
 * nothing.
 */
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;

namespace LightLossFactorForm
{
    /// <summary>
    /// Outdoor luminaire dirt depreciation (CIE 154 maintenance factors): luminaire protection ×
    /// pollution × cleaning interval. Raises FactorSelected in percent once all three are picked.
    /// </summary>
    public class ldd_outdoor : UserControl
    {
        public delegate void OnFactorSelect(int Factor);
        public event OnFactorSelect FactorSelected;

        // [protection IP2X, IP5X, IP6X][pollution High, Medium, Low][12, 18, 24, 36 months]
        private static readonly int[][][] factors = {
            new[] { new[] { 53, 48, 45, 42 }, new[] { 62, 58, 56, 53 }, new[] { 82, 80, 79, 78 } },
            new[] { new[] { 89, 87, 84, 76 }, new[] { 90, 88, 86, 82 }, new[] { 92, 91, 90, 88 } },
            new[] { new[] { 91, 90, 88, 83 }, new[] { 92, 91, 89, 87 }, new[] { 93, 92, 91, 90 } } };

        /// <summary>
        /// Item order in each list must match the matching axis of factors, because the selected
        /// index is used directly as the table index.
        /// </summary>
        private ListViewEx listProtection, listPollution, listCleaning;

        public ldd_outdoor()
        {
            TableLayoutPanel grid = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 1, BackColor = System.Drawing.Color.White };
            // Three equal columns, one per list.
            for (int i = 0; i < 3; i++)
                grid.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.3F));
            listProtection = AddList(grid, 0, "listProtection", "Luminaire Protection", "IP2X", "IP5X", "IP6X");
            listPollution = AddList(grid, 1, "listPollution", "Pollution", "High", "Medium", "Low");
            listCleaning = AddList(grid, 2, "listCleaning", "Cleaning Cycle", "12 Months", "18 Months", "24 Months", "36 Months");
            Controls.Add(grid);
            Size = new System.Drawing.Size(732, 405);
        }

        private ListViewEx AddList(TableLayoutPanel grid, int column, string name, string header, params string[] items)
        {
            // MultiSelect false keeps SelectedIndices to one entry, and HideSelection false keeps
            // each pick visible after focus moves to another list.
            ListViewEx list = new ListViewEx { Name = name, Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false, Font = new System.Drawing.Font("Tahoma", 9.75F) };
            list.Columns.Add(header, 220);
            foreach (string item in items)
                list.Items.Add(item);
            // All three lists share this handler, so a change in any of them recomputes the
            // factor.
            list.SelectedIndexChanged += list_SelectedIndexChanged;
            grid.Controls.Add(list, column, 0);
            return list;
        }

        private void list_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Example: IP5X, Medium and 24 Months select indices 1, 1 and 2, giving
            // factors[1][1][2] = 86.
            if (listProtection.SelectedIndices.Count > 0 && listPollution.SelectedIndices.Count > 0 && listCleaning.SelectedIndices.Count > 0)
                FactorSelected(factors[listProtection.SelectedIndices[0]][listPollution.SelectedIndices[0]][listCleaning.SelectedIndices[0]]);
        }
    }
}
