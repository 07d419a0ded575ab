/*
 * Base side panel for statistics: a white, auto-scrolling control that holds its owning designer
 * and offers no-op virtual hooks that derived panels override to apply settings and refresh their
 * figures.
 */
using System.Windows.Forms;
using IXRARIX.Project;


namespace IXRARIX.BaseDesigner.SidePanels
{
    public class BaseStatisticsPanel : UserControl
    {
        private BaseDesigner designer;
        private System.ComponentModel.IContainer components;

        #region Constructors / Main Functions
        public BaseStatisticsPanel()
        {
            this.InitializeComponent();
            this.BackColor = System.Drawing.Color.White;
        }

        /// <summary>
        /// Only this constructor sets designer; a panel built with the parameterless constructor
        /// keeps it null.
        /// </summary>
        public BaseStatisticsPanel(BaseDesigner myDesigner)
        {
            this.InitializeComponent();
            this.BackColor = System.Drawing.Color.White;

            this.designer = myDesigner;
        }

        public virtual void ApplyUserSettings(ApplicationSettings settings)
        {
            
        }

        /// <summary>
        /// Do not call this method directly. 
        /// Call "designer.UpdateStatsPanel instead;
        /// </summary>
        public virtual void UpdateStatistics()
        {

        }
        #endregion

        /// <summary>
        /// Disposes the designer-created component container, when there is one, before the base
        /// control disposes itself.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // BaseStatisticsPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.White;
            this.Name = "BaseStatisticsPanel";
            this.Size = new System.Drawing.Size(192, 522);
            this.ResumeLayout(false);
        }
    }
}
