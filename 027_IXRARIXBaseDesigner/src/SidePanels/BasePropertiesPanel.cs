/*
 * Builds a white-free property panel: a "No properties" label docked along the top and a bordered,
 * auto-scrolling panel filling the rest, recolored from application settings. SetProperties is an
 * empty virtual hook.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// Base for the property side panel: a bordered panel holding the property rows of the
    /// selected entities, and a label shown when nothing is selected.
    /// </summary>
    public class BasePropertiesPanel : UserControl
    {
        public BaseDesigner designer;
        protected Label lblNoProperties;
        protected PanelEx propPanel;
        protected PanelEx panelBorder;

        public BasePropertiesPanel()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor, so all child controls exist before the designer
        /// is stored.
        /// </summary>
        public BasePropertiesPanel(BaseDesigner myDesigner) : this()
        {
            designer = myDesigner;
        }

        /// <summary>
        /// The entities whose properties are shown.
        /// </summary>
        public IList<Entity> SelectedEntities { get; set; }

        public virtual void SetProperties(object objClass)
        {
        }

        /// <summary>
        /// Relies on the fields created in InitializeComponent, which both constructors run first.
        /// </summary>
        public virtual void ApplyUserSettings(ApplicationSettings settings)
        {
            this.BackColor = settings.PanelBackground;
            propPanel.BackColor = settings.PanelBackground;
            panelBorder.Style.BorderColor.Color = settings.BorderColor;
            lblNoProperties.ForeColor = settings.FontColor;
        }

        /// <summary>
        /// The label is added after the border panel so that docking gives it the top strip and the
        /// border panel fills what remains.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblNoProperties = new Label();
            this.propPanel = new PanelEx();
            this.panelBorder = new PanelEx();
            this.panelBorder.SuspendLayout();
            this.SuspendLayout();
            this.lblNoProperties.Dock = DockStyle.Top;
            this.lblNoProperties.Text = "No properties";
            this.lblNoProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.propPanel.Dock = DockStyle.Fill;
            this.propPanel.AutoScroll = true;
            this.panelBorder.Dock = DockStyle.Fill;
            this.panelBorder.Controls.Add(this.propPanel);
            this.Controls.Add(this.panelBorder);
            this.Controls.Add(this.lblNoProperties);
            this.Name = "BasePropertiesPanel";
            this.panelBorder.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
