/*
 * Panel designer form: the full constructor hands its arguments to BaseDesigner and sets
 * DesignerName to "panel". The parameterless one only runs InitializeComponent.
 */
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PanelDesigner
{
    public partial class BasePanelDesigner : BaseDesigner
    {
        public BasePanelDesigner()
        {
            InitializeComponent();
        }

        public BasePanelDesigner(string title, string summary, int id, Project.Design design, Project.Project project)
            : base(title, summary, id, design, project)
        {
            InitializeComponent();
            DesignerName = "panel";
        }
    }
}
