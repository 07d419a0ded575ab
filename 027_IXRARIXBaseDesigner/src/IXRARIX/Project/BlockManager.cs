/*
 * Holds the project it is constructed with and defines no other behavior.
 */
namespace IXRARIX.Project
{
    class BlockManager
    {
        private Project project;

        public BlockManager(Project p)
        {
            project = p;
        }
    }
}
