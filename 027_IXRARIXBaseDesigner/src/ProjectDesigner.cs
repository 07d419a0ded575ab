namespace IXRARIX.BaseDesigner
{
    /// <summary>
    /// The project-wide designer: it holds the undo points of the project properties.
    /// </summary>
    public class ProjectDesigner : BaseDesigner
    {
        public ProjectDesigner()
        {
        }

        public ProjectDesigner(string title, string summary, int id, IXRARIX.Project.Project project)
            : base(title, summary, id, null, project)
        {
            UndoRedo = new UndoController(this, 20);
        }
    }
}
