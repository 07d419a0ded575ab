/*
 * A WinForms user control serves as a base for a layer side panel, alongside a small holder for
 * one command. Its layer, settings and toolbar methods are empty virtual hooks, so derived panels
 * override them to show layers, selection and state.
 */
namespace IXRARIX.BaseDesigner.SidePanels
{
    using IXRARIX.BaseDesigner.Commands;
    using IXRARIX.BaseDesigner.Drawing;
    using IXRARIX.BaseDesigner.EntityManager;
    using IXRARIX.Project;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Holds one BaseCommand, given at construction and replaceable later through the setter.
    /// </summary>
    public class PropStore
    {
        public BaseCommand Command
        {
            get;
            set;
        }

        public PropStore(BaseCommand cmd)
        {
            this.Command = cmd;
        }
    }

    public class BaseLayersPanel : UserControl
    {
        /// <summary>
        /// Stays null when the parameterless constructor is used.
        /// </summary>
        private BaseDesigner designer = null;
        private IContainer components = null;

        public BaseLayersPanel()
        {
            this.InitializeComponent();
        }

        public BaseLayersPanel(BaseDesigner myDesigner)
        {
            this.InitializeComponent();
            this.designer = myDesigner;
        }

        public virtual void UpdateLayers(LayerManager layerMgr)
        {
        }

        public virtual void ApplyUserSettings(ApplicationSettings settings)
        {
        }

        public virtual void SelectLayer(int layerID)
        {
        }

        public virtual void ChangeLayerState(int layerID, Layer.Modes state)
        {
        }

        public virtual void HideToolbar(bool visible)
        {
        }

        protected override void Dispose(bool disposing)
        {
            // The components container is disposed only for an explicit dispose, and only when it
            // was created.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Applies the resources stored under "$this" and font-based scaling between SuspendLayout
        /// and ResumeLayout.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(BaseLayersPanel));
            base.SuspendLayout();
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            base.Name = "BaseLayersPanel";
            base.ResumeLayout(false);
        }
    }
}
