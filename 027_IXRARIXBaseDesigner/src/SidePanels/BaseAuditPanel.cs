using System.Windows.Forms;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// Base for the audit side panel; designers derive their own and override ApplyUserSettings.
    /// </summary>
    public class BaseAuditPanel : UserControl
    {
        protected BaseDesigner designer;

        public BaseAuditPanel()
        {
            this.BackColor = System.Drawing.Color.White;
        }

        public BaseAuditPanel(BaseDesigner myDesigner) : this()
        {
            this.designer = myDesigner;
        }

        public virtual void ApplyUserSettings(ApplicationSettings settings)
        {
        }
    }
}
