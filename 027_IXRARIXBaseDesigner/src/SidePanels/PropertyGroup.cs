/*
 * Describes a named group of property editors and builds the ExpandablePanel that shows them. The
 * constructor titles the panel, colours it from the designer project's settings with entity or
 * command styling, and keeps the group's editors in PropList.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using IXRARIX.Project;

using IXRARIX.BaseDesigner.PropertyPanel;   
using IXRARIX.BaseDesigner.Properties;

namespace IXRARIX.BaseDesigner.SidePanels
{
    public class PropertyGroup
    {
        public enum GroupTypes
        {
            Entity,
            Command
        }

        public string GroupCategory;
        public string DisplayName;
        
        public GroupTypes GroupType;

        public bool isMisc;

        
        public List<BaseProperty> PropList;
        public ExpandablePanel grpPanel;
        /// <summary>
        /// propPanelControl must have a designer whose project has settings, because the
        /// constructor reads those colours.
        /// </summary>
        public PropertyGroup(string GroupCategory, string DisplayName, GroupTypes type, 
        BasePropertiesPanel propPanelControl)
        {
            this.GroupCategory = GroupCategory;
            this.DisplayName = DisplayName;
            
            this.GroupType = type;
            this.PropList = new List<BaseProperty>();

            grpPanel = new ExpandablePanel();
            // The title is a leading space plus the upper-cased display name, so "Motion" shows as
            // " MOTION". A null DisplayName throws here.
            grpPanel.TitleText = " " + DisplayName.ToUpper();
            
            grpPanel.TitleStyle.Alignment = StringAlignment.Near;
            grpPanel.ButtonImageExpand = Resources.expand16;
            grpPanel.ButtonImageCollapse = Resources.collapse16;
            grpPanel.ExpandOnTitleClick = false;
            
            // With the expand button hidden and title clicks not toggling, the group cannot be
            // expanded or collapsed from its title.
            grpPanel.ExpandButtonVisible = false;

            // Entity groups use the settings' font colour on the panel background, and command
            // groups use white text on the accent colour. Setting BackColor1 and BackColor2 to the
            // same colour gives a flat title with no gradient.
            if(GroupType == GroupTypes.Entity)
            {
                    grpPanel.TitlePanel.Style.ForeColor.Color = propPanelControl.designer.project.settings.FontColor;
                    grpPanel.TitlePanel.Style.BackColor1.Color = propPanelControl.designer.project.settings.PanelBackground;
                    grpPanel.TitlePanel.Style.BackColor2.Color = propPanelControl.designer.project.settings.PanelBackground;
            }
            else
            {
                    grpPanel.TitlePanel.Style.ForeColor.Color = Color.White;
                    grpPanel.TitlePanel.Style.BackColor1.Color = propPanelControl.designer.project.settings.AccentColor;
                    grpPanel.TitlePanel.Style.BackColor2.Color = propPanelControl.designer.project.settings.AccentColor;
            }

                // The title font takes the panel control's font family at 9 point bold.
                grpPanel.TitlePanel.Font = new Font(propPanelControl.Font.FontFamily, 9, FontStyle.Bold);

            //Controls are added to the top of the panels control list. Loop downward to order
            //the list correctly.
            for (int i = PropList.Count - 1; i >= 0; i--)
            {
                BaseProperty bp = PropList[i];
                grpPanel.Controls.Add(bp);
                bp.RenderPropertyValue(bp.MyProperty.Value, bp.AllValuesTheSame);
            }
        }
    }
}
