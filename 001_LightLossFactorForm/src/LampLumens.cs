/*
 * Lets the user pick a lamp type and then one of its descriptions, and reports that lamp's
 * lumen-depreciation factor. A fixed table of LampInfo rows feeds two check-box lists: the left
 * list shows the distinct types, and selecting one binds the right list to that type's
 * descriptions, with each factor stored in Tag. Selecting a description raises FactorSelected,
 * except for the -1 row, which replaces the lists with a LumenMaintenancePanel whose factors are
 * forwarded through the same event. ManageCheckboxes keeps check marks in step with selection
 * while the suspendEvents flag is set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace LightLossFactorForm
{
    public partial class LampLumens : UserControl
    {
        ListViewItem lastHover;
        Color highlight;

        /// <summary>
        /// True while ManageCheckboxes rewrites check states, so the ItemChecked handlers don't
        /// turn those programmatic checks into new selections.
        /// </summary>
        bool suspendEvents = false;

        public LampLumens()
        {
            InitializeComponent();
            // Because of this subscription, raising LM80Selected also opens the LM80 entry panel,
            // in addition to notifying any outside subscribers.
            LM80Selected += () => btnLM80_Click(this, EventArgs.Empty);

            bindLampTypes();
            highlight = Color.FromArgb(254, 214, 94);

            // State image 0 is drawn for unchecked items and image 1 for checked ones, so the
            // order of these two adds matters.
            ImageList img = new ImageList();
            img.ImageSize = new Size(16, 16);
            img.Images.Add(Properties.Resources.unchecked_gray);
            img.Images.Add(Properties.Resources._checked);

            listLampDetail.StateImageList = img;
            listLamps.StateImageList = img;
        }

        public class LampInfo
        {
            public LampInfo(string type, string desc, int factor)
            {
                Type = type;
                Description = desc;
                Factor = factor;
            }

            public string Type { get; set; }
            public string Description { get; set; }
            public int Factor { get; set; }
        }

        /// <summary>
        /// Builds a new array on every read. A factor of -1 on the last row marks the entry that
        /// opens LM80 data entry instead of giving a fixed factor.
        /// </summary>
        protected LampInfo[] LampLumenDepreciation
        {
            get
            {
                return new LampInfo[]
            {
                new LampInfo("High Pressure Sodium","High end of range", 80),
                new LampInfo("High Pressure Sodium","Low end of range", 65),
                new LampInfo("Metal Halide","Ceramic arc tube pulse start electronic ballast", 70),
                new LampInfo("Metal Halide","Ceramic arc tube pulse start magnetic ballast", 70),
                new LampInfo("Metal Halide","Quartz arc tube pulse start magnetic ballast", 65),
                new LampInfo("Metal Halide","Quartz arc tube probe start magnetic ballast", 50),
                new LampInfo("Fluorescent","High performance 800 series T8 12hrs/start	", 94),
                new LampInfo("Fluorescent","T5HO 3hrs/start", 95),
                new LampInfo("Fluorescent","High performance 800 series T8 3hrs/start", 94),
                new LampInfo("Fluorescent","800 Series T8, 3hrs/start", 90),
                new LampInfo("Fluorescent","700 Series T8, 3hrs/start	", 88),
                new LampInfo("Fluorescent","4-Pin CFL, 3hrs/start	", 86),
                new LampInfo("Fluorescent","F40T12 Halophosphate	", 80),
                new LampInfo("LED","LM90", 90),
                new LampInfo("LED","LM80", 80),
                new LampInfo("LED","LM70", 70),
                new LampInfo("LED","LM60", 60),
                new LampInfo("LED","LM50", 50),
                new LampInfo("LED","Enter LM80 Data", -1),

            };
            }
        }

        #region Providers

        private void bindLampTypes()
        {
            List<ListViewItem> items = new List<ListViewItem>();

            // GroupBy keeps keys in order of first appearance, so the list shows four types in
            // table order: High Pressure Sodium, Metal Halide, Fluorescent, LED.
            var lampTypes = from lamp in LampLumenDepreciation
                    group lamp by lamp.Type into g
                    select g;

            foreach (var lampType in lampTypes)
            {
                items.Add(new ListViewItem(lampType.Key));
            }

            listLamps.Items.Clear();
            listLamps.Items.AddRange(items.ToArray());
        }

        #endregion Providers

        #region Events

        private void listLamps_Resize(object sender, EventArgs e)
        {
            listLamps.Columns[0].Width = listLamps.Width; ;
        }

        private void listLamps_MouseMove(object sender, MouseEventArgs e)
        {

        }

        private void listLamps_ItemMouseHover(object sender, ListViewItemMouseHoverEventArgs e)
        {


        }

        private void listLamps_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void bindLampDetails(string Lamp)
        {
            List<ListViewItem> items = new List<ListViewItem>();

            // Matches on the exact Type text; for example, "Metal Halide" yields four rows with
            // factors 70, 70, 65 and 50.
            var details = from lamp in LampLumenDepreciation
                    where lamp.Type == Lamp
                    select lamp;

            foreach (var item in details)
            {
                ListViewItem i = new ListViewItem(item.Description);
                // Stores the factor in Tag, where listLampDetail_SelectedIndexChanged reads it
                // back.
                i.Tag = item.Factor;
                items.Add(i);
            }

            listLampDetail.Items.Clear();
            listLampDetail.Items.AddRange(items.ToArray());
        }



        private void listLampDetail_ItemMouseHover(object sender, ListViewItemMouseHoverEventArgs e)
        {
            foreach (var x in listLampDetail.Items)
            {
                var item = ((ListViewItem)x);
                item.BackColor = System.Drawing.Color.White;
            }
        }

        private void listLampDetail_Resize(object sender, EventArgs e)
        {
            // Uses listLamps.Width because both table columns take 50%, so the two lists are the
            // same width; the designer wires both lists' Resize events to this handler.
            listLampDetail.Columns[0].Width = listLamps.Width;
        }

        private void listLampDetail_SelectedIndexChanged(object sender, EventArgs e)
        {
            // MultiSelect is off, so this loop visits at most one item.
            foreach (ListViewItem lamp in listLampDetail.SelectedItems)
            {
                if (!string.IsNullOrEmpty(lamp.Text))
                {
                    int factor = 0;
                    // For example, selecting "T5HO 3hrs/start" parses its Tag of 95 and raises
                    // FactorSelected(95).
                    if (int.TryParse(lamp.Tag.ToString(), out factor))
                    {
                        if (factor == -1)
                        {
                            LM80Selected();
                            // Clears selection and check on the -1 row, so no detail stays marked
                            // while the entry panel is shown.
                            lamp.Selected = false;
                            lamp.Checked = false;
                        }
                        else
                        {
                            FactorSelected(factor);
                        }
                    }
                }
            }
            ManageCheckboxes((DevComponents.DotNetBar.Controls.ListViewEx)sender);
        }

        #endregion Events

        private void listLamps_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // ItemSelectionChanged also fires for an item losing selection, and e.Item is then
            // that item.
            ManageCheckboxes((DevComponents.DotNetBar.Controls.ListViewEx)sender);
            bindLampDetails(e.Item.Text);
        }

        private void ManageCheckboxes(DevComponents.DotNetBar.Controls.ListViewEx list)
        {
            // Unchecks everything first and then checks the selected items, so check marks end up
            // matching selection; the flag stops the ItemChecked handlers from acting on these
            // changes.
            suspendEvents = true;
            foreach (ListViewItem item in list.CheckedItems)
            {
                item.Checked = false;
            }

            foreach (ListViewItem item in list.SelectedItems)
            {
                item.Checked = true;
            }
            suspendEvents = false;
        }

        public delegate void OnFactorSelect(int Factor);

        public event OnFactorSelect FactorSelected;

        public delegate void OnLM80Select();

        public event OnLM80Select LM80Selected;

        private void btnLM80_Click(object sender, EventArgs e)
        {
            // Hides the lists' table and adds the panel to this control's Controls, where it fills
            // the space.
            LumenMaintenancePanel tm21 = new LumenMaintenancePanel();
            tm21.Dock = DockStyle.Fill;
            tm21.FactorSelected += LM80;
            tm21.update();

            tableLayoutPanel1.Hide();

            this.Controls.Add(tm21);
        }

        /// <summary>
        /// Forwards a factor from the LM80 entry panel through this control's FactorSelected.
        /// </summary>
        protected void LM80(int Factor)
        {
            FactorSelected(Factor);
        }

        private void listLamps_ItemChecked_1(object sender, ItemCheckedEventArgs e)
        {
            // Checking an item's box selects that item, which in turn runs the selection handlers.
            if (!suspendEvents && e.Item.Checked)
            {
                e.Item.Selected = true;
            }
        }

        private void listLampDetail_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (!suspendEvents && e.Item.Checked)
            {
                e.Item.Selected = true;
            }
        }
    }
}
