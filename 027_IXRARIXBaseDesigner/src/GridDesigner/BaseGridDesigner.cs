/*
 * Schedule designer form: the full constructor passes its arguments to BaseDesigner, sets
 * DesignerName to "schedule" and creates an UndoController from this form and 20.
 */
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.GridDesigner
{
    public partial class BaseGridDesigner : BaseDesigner
    {
        /// <summary>
        /// Only runs InitializeComponent, so DesignerName and UndoRedo are not set here.
        /// </summary>
        public BaseGridDesigner()
        {
            InitializeComponent();
        }

        public BaseGridDesigner(string title, string summary, int id, Project.Design design, Project.Project project)
            : base(title, summary, id, design, project)
        {
            InitializeComponent();
            DesignerName = "schedule";
            UndoRedo = new UndoController(this,20);
            this.project = project;
        }

       
    }
}
