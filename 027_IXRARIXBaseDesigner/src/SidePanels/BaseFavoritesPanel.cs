using System.Windows.Forms;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// Base for the favorites side panel; designers derive their own and override ApplyUserSettings.
    /// </summary>
    public class BaseFavoritesPanel : UserControl
    {
        protected BaseDesigner designer;

        public BaseFavoritesPanel()
        {
            this.BackColor = System.Drawing.Color.White;
        }

        public BaseFavoritesPanel(BaseDesigner myDesigner) : this()
        {
            this.designer = myDesigner;
        }

        public virtual void ApplyUserSettings(ApplicationSettings settings)
        {
        }
    }
}
