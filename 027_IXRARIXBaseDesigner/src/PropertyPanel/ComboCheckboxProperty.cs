/*
 * Edits which zones the selected instances belong to, using a dropdown button whose sub-items are
 * checkable zones of the current drawing, laid over a read-only text box. RenderPropertyValue
 * rebuilds the zone items from the first selected object's memberships, then compares every
 * selected object's Zones string; if any differ, it unchecks every item and shows "[...]". Edits
 * skip the property timer: when the popup closes, each zone's checked state is applied to every
 * selected object's entity, and the checked zones are saved together as the new value.
 */
using DevComponents.DotNetBar;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.Common;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public partial class ComboCheckboxProperty : BaseProperty
    {
        /// <summary>
        /// The only zone source so far; SetDataSource and ButtonX1_PopupClose do nothing for any
        /// other value.
        /// </summary>
        public enum dataSources
        {
            zones
        }

        #region ----- inherited properties & functions -----
        /// <summary>
        /// Recreated empty on every SetDataSource call.
        /// </summary>
        protected List<int> valueList;
        /// <summary>
        /// Holds the comma-separated zone labels that SetDataSource builds, and later the display
        /// text, with "none" standing for an empty list.
        /// </summary>
        protected string initialValue;
        protected int initialindex;

        public dataSources DataSource { get; set; }

        /// <summary>
        /// Parameterless constructor; it only builds the child controls and does not set up a
        /// label, theming or events.
        /// </summary>
        public ComboCheckboxProperty()
        {
            InitializeComponent();
        }
        public ComboCheckboxProperty(BaseDesigner designer, System.ComponentModel.PropertyDescriptor propDesc, object obj, dataSources source) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            designer.project.settings.ThemeControl(buttonX1);
            designer.project.settings.ThemeControl(textBoxX1);
            this.ApplyLabel(MyProperty.Name);
            // Read-only properties get a disabled button, so the popup can't open and nothing is
            // ever written back.
            buttonX1.Enabled = !MyProperty.ReadOnly;
            // Left alignment keeps the start of a truncated zone list readable.
            buttonX1.TextAlignment = DevComponents.DotNetBar.eButtonTextAlignment.Left;
            DataSource = source;
            // Closing the popup is where changes are committed, so the checkboxes can be toggled
            // many times before anything is saved.
            buttonX1.PopupClose += ButtonX1_PopupClose;
            this.Resize += ComboCheckboxProperty_Resize;
        }

        /// <summary>
        /// Keeps the button inset one pixel inside the text box. With the control 323 wide and the
        /// button at left 129, the text box becomes 323 - 134 = 189 wide, and the button becomes
        /// 187 by 23.
        /// </summary>
        private void ComboCheckboxProperty_Resize(object sender, EventArgs e)
        {
            textBoxX1.Left = 128;
            textBoxX1.Width = Width - (buttonX1.Left + 5);
            textBoxX1.Height = 25;

            buttonX1.Top = textBoxX1.Top + 1;
            buttonX1.Left = textBoxX1.Left + 1;
            buttonX1.Width = textBoxX1.Width - 2;
            buttonX1.Height = textBoxX1.Height - 2;
        }

        /// <summary>
        /// Rebuilds the zone sub-items from the drawing's zones and checks each one the first
        /// selected object is already in. Zone IDs are compared, not references.
        /// </summary>
        private void SetDataSource()
        {
            string options = "";
            this.valueList = new List<int>();

            if (this.DataSource == dataSources.zones)
            {
                InstanceInfo info = (InstanceInfo)this.MyProperty.PropertyObjects[0].ParentClass;
                int productID = info.Ent.ProductID;
                List<Zone> zones = this.designer.project.ZoneManager.GetZonesByDrawing(this.designer.DesignerID);
                // Clears the old items, since the list is rebuilt on every render.
                buttonX1.SubItems.Clear();
                buttonX1.AutoExpandOnClick = true;

                foreach (Zone zone in zones)
                {
                    ButtonItem bi = new ButtonItem();
                    bi.Text = zone.Label;
                    bi.Tag = zone;
                    bi.AutoCheckOnClick = true;
                    bi.Checked = false;
                    // Leaves the popup open after a click, so several zones can be toggled in one
                    // visit.
                    bi.AutoCollapseOnClick = false;
                    designer.project.settings.ThemeControl(bi);

                    foreach (Zone existingZone in info.InZones)
                    {
                        if (zone.ID == existingZone.ID)
                        {
                            bi.Checked = true;

                            // Joins matching labels in drawing order; for example, "North" and
                            // "South" give "North, South".
                            if (options.Length > 0)
                                options += ", ";

                            options += zone.Label;
                        }
                    }
                    buttonX1.SubItems.Add(bi);
                }
                initialValue = options;

                // Placed after the loop so the button lines up with the text box at x = 128.
                buttonX1.Left = 128;
            }
        }

        /// <summary>
        /// Runs when the zone popup closes. Each zone item is applied to every selected object
        /// through UpdateProperties; an unchecked item takes every selected object out of that
        /// zone. The checked zones are then saved as the value, and the label is refreshed.
        /// </summary>
        private void ButtonX1_PopupClose(object sender, EventArgs e)
        {
            string options = "";

            if (this.DataSource == dataSources.zones)
            {
                InstanceInfo info = (InstanceInfo)this.MyProperty.PropertyObjects[0].ParentClass;
                int productID = info.Ent.ProductID; 
                List<Zone> zones = this.designer.project.ZoneManager.GetZonesByDrawing(this.designer.DesignerID);
                List<Zone> zones2 = new List<Zone>();
                foreach (ButtonItem bi in buttonX1.SubItems)
                {
                    // Only items tagged with a Zone are processed, so any other sub-items are left
                    // alone.
                    if (bi.Tag is Zone)
                    {
                        Zone thisZone = (Zone)bi.Tag;
                        UpdateProperties(thisZone, bi.Checked);

                        if (bi.Checked)
                        {
                            if (options.Length > 0)
                                options += ", ";

                            options += bi.Text;
                            zones2.Add((Zone)bi.Tag);
                        }
                    }
                }
                SaveToSelectedObjects(zones2);
            }
            SetText(options);
        }

        /// <summary>
        /// Brings each selected object's entity into line with one zone's checked state. Membership
        /// is checked by zone ID before any change, so an entity already in the zone is not added
        /// again, and an entity not in it is not removed.
        /// </summary>
        private void UpdateProperties(Zone thisZone, bool isInZone)
        {
            foreach (BaseProperty.PropertyObject po in this.MyProperty.PropertyObjects)
            {
                InstanceInfo Info = (InstanceInfo)po.ParentClass;
                bool found = false;
                foreach (Zone z1 in Info.InZones)
                {
                    if (z1.ID == thisZone.ID)
                    {
                        found = true;
                        break;
                    }
                }

                if (isInZone && !found)
                {
                    thisZone.AddToZone(Info.Ent);
                }

                if (!isInZone)
                {
                    if (found)
                    {
                        thisZone.RemoveFromZone(Info.Ent.ID);
                    }
                }
            }
        }

        /// <summary>
        /// Stores the text, shows "none" when it is empty, and puts the full text in the tooltip.
        /// Anything longer than 17 characters is cut to 17 plus "..."; for example, "North, South,
        /// East" (18 characters) shows as "North, South, Eas...".
        /// </summary>
        private void SetText(string mes)
        {
            this.initialValue = mes;
            if (string.IsNullOrEmpty(this.initialValue))
                this.initialValue = "none";

            buttonX1.Text = this.initialValue;
            buttonX1.Tooltip = this.initialValue;
            int max = 17;
            
            if (this.initialValue.Length > max)
            {
                string mid = this.initialValue.Substring(0, max);
                buttonX1.Text = mid + "...";
            }
        }

        /// <summary>
        /// The caller's allSelectionsTheSame is ignored and recomputed from the selected objects'
        /// zone strings. isUpdating is set for the duration of the render.
        /// </summary>
        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);
            this.isUpdating = true;

            this.SetDataSource();
            // Assume agreement until two objects' Zones strings are found to differ.
            allSelectionsTheSame = true;

            //check if objects have different zone assignments
            if (this.MyProperty.PropertyObjects.Count > 0)
            {
                int loopIndex = 0;
                string prevZones = "";
                foreach (BaseProperty.PropertyObject po in this.MyProperty.PropertyObjects)
                {
                    InstanceInfo Info = (InstanceInfo)po.ParentClass;

                    // Each object is compared with the one before it; the first mismatch stops the
                    // loop.
                    if (loopIndex > 0 && prevZones != Info.Zones)
                    {
                        allSelectionsTheSame = false;
                        break;
                    }
                    prevZones = Info.Zones;
                    loopIndex++;
                }

                if (!allSelectionsTheSame)
                {
                    //make sure each subitem is unchecked. Since we are having a different selection when more than one object is selected at this point.
                    foreach (ButtonItem bi in buttonX1.SubItems.Cast<ButtonItem>())
                    {
                        if (bi.Checked)
                            bi.Checked = false;
                    }
                }
            }

            string defaultMessage = "[...]";

            if (allSelectionsTheSame)
            {
                SetText(initialValue);
            }
            else
            {
                // Mixed selections show the placeholder instead of any one object's zones.
                this.buttonX1.Text = defaultMessage;
            }

            //need to refresh the size of the button and text box since set text can change the text. 
            ComboCheckboxProperty_Resize(null, null);
            // Rendering is not a user edit, so the change flag is cleared.
            ValueChanged = false;
            this.isUpdating = false;
        }

        /// <summary>
        /// Always reports no pending changes; zone edits are saved in ButtonX1_PopupClose instead.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            return false;
        }

        #endregion
    }
}
