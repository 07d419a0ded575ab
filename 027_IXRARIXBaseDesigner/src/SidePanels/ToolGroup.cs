using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.PropertyPanel;
using IXRARIX.BaseDesigner.Properties;
using IXRARIX.Project;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// One toolbox section: a titled expandable panel with a selector below it that lays out the
    /// group's tools.
    /// </summary>
    public class ToolGroup
    {
        /// <summary>
        /// Name of the ToolGroup
        /// </summary>
        public string Name;

        /// <summary>
        /// List containing all Tools that belong to this ToolGroup
        /// </summary>
        public List<ToolItem> Tools;

        /// <summary>
        /// Controls the layout of the tools in this ToolGroup
        /// </summary>
        public BaseToolboxSelector SelectionControl;

        /// <summary>
        /// The ExpandablePanel which contains all UI used by the ToolGroup
        /// </summary>
        public ExpandablePanel GroupExpandPanel;

        /// <summary>
        /// Controls the position of this ToolGroup in the window
        /// </summary>
        public int Position;

        /// <summary>
        /// Controls if the items in this group can be sorted by drag-and-drop
        /// </summary>
        public bool CanSort = true;

        /// <summary>
        /// Controls if the items in this group can be removed by drag-and-drop
        /// </summary>
        public bool CanRemoveItems = true;

        #region ToolGroup construction / loading. 

        /// <summary>
        /// Constructor for ToolGroup.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        /// <param name="Tools">List of Tools to add.</param>
        /// <param name="settings">Settings for this project</param>
        public ToolGroup(string groupName, List<ToolItem> Tools, ApplicationSettings settings, bool sortable)
        {
            Name = groupName;

            // Starts empty so lookups work even when no tool list is passed.
            this.Tools = new List<ToolItem>();


            #region UI Layout
            this.GroupExpandPanel = new ExpandablePanel();
            // Only the title is upper-cased; Name keeps the given case for the Project check and
            // the XML.
            this.GroupExpandPanel.TitleText = groupName.ToUpper();
            this.GroupExpandPanel.TitleStyle.Alignment = StringAlignment.Near;
            this.GroupExpandPanel.ButtonImageExpand = Resources.expand16;
            this.GroupExpandPanel.ButtonImageCollapse = Resources.collapse16;
            this.GroupExpandPanel.ExpandOnTitleClick = true;
            this.GroupExpandPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.GroupExpandPanel.TitlePanel.RefreshStyleSystemColors();
            this.GroupExpandPanel.TitlePanel.Style.Border = eBorderType.DashDot;
            this.GroupExpandPanel.TitlePanel.Style.ForeColor.Alpha = 255;
            this.GroupExpandPanel.TitlePanel.Style.ForeColor.Color = settings.FontColor;

            
            // The same colour on both ends gives a flat title bar instead of a gradient.
            this.GroupExpandPanel.TitlePanel.Style.BackColor1.Color = settings.BackGroundColor;
            this.GroupExpandPanel.TitlePanel.Style.BackColor2.Color = settings.BackGroundColor;
            this.GroupExpandPanel.Style.Border = eBorderType.None;

            this.SelectionControl = new BaseToolboxSelector();
            this.SelectionControl.Sortable = sortable;
            // Case-sensitive: only a group named exactly Project blocks removal.
            this.SelectionControl.CanRemove = groupName != "Project";
            this.SelectionControl.GroupName = groupName;

            //Add a SelectionPanel to the group's ExpandablePanel
            this.GroupExpandPanel.Controls.Add(this.SelectionControl);

            this.SelectionControl.BorderStyle = BorderStyle.None;
            this.SelectionControl.Dock = System.Windows.Forms.DockStyle.Top;

            #endregion
            if (Tools != null)
            {
                SetTools(Tools);
            }
        }
        public void SetTools(List<ToolItem> Tools)
        {
            // Keeps the caller's list itself, not a copy, and the list must not be null. Every
            // tool's Category is overwritten with this group's name.
            this.Tools = Tools;
            foreach (ToolItem t in this.Tools)
            {
                t.Category = this.Name;
            }
            this.SelectionControl.LoadTools(Tools);
            UpdateLayout();
        }
        /// <summary>
        /// Updates the height of GroupExpandPanel to accommodate all of the tools.
        /// This method is automatically called by the BaseToolboxSelector whenever the number of tools changes,
        /// and so it generally doesn't need to be called manually.
        /// </summary>
        public void UpdateLayout()
        {
            // The selector is sized first because the new panel height is read from it.
            SelectionControl.AutoSizePanel();

            //adjust the group expand panel height to fit the items
            if (this.GroupExpandPanel.Expanded == true)
            {
                // Example: a 200 pixel selector under a 26 pixel title gives 226. A collapsed
                // panel keeps its height.
                int h = SelectionControl.Height + GroupExpandPanel.TitleHeight;

                this.GroupExpandPanel.Height = h;
            }
        }
        #endregion
        /// <summary>
        /// Returns a the specified ToolItem.
        /// </summary>
        /// <param name="toolID">ID of the Tool to find.</param>
        /// <returns></returns>
        public ToolItem GetTool(int toolID)
        {
            foreach (ToolItem t in Tools)
            {
                if (toolID == t.ID)
                {
                    return t;
                }
            }
            return null;
        }

        /// <summary>
        /// Exact, case-sensitive name match.
        /// </summary>
        public bool HasTool(string name)
        {
            foreach (ToolItem t in Tools)
            {
                if (name == t.Name)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Removes a Tool from this ToolGroup.
        /// </summary>
        /// <param name="toolID">ID of the Tool to be removed.</param>
        public void Remove(int toolID)
        {
            // Removes only the first tool with that ID and returns at once, so the loop never
            // advances over the changed list. Unknown IDs are ignored.
            foreach (ToolItem t in Tools)
            {
                if (toolID == t.ID)
                {
                    Tools.Remove(t);
                    return;
                }
            }
        }

        /// <summary>
        /// Create and return an XElement containing this ToolGroup.
        /// </summary>
        /// <returns>An XElement containing this ToolGroup.</returns>
        public XElement CreateXML()
        {
            // Returns null for these groups; XElement ignores null content, so a parent built from
            // all groups simply omits them.
            if (this.Name == "Project" || this.Name == "Luminaires")
            {
                //ignore this group
                return null;
            }


            return new XElement("Group",
                    new XAttribute("Name", Name),
                    new XElement("Tools",
                        from item in Tools
                        select item.CreateXML()));
        }
    }
}
