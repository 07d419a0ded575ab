/*
 * Gives tests a throwaway project. NewFolder makes a uniquely named folder under the temp path.
 * Create points the project's data and product paths beneath that folder and opens favorites.
 * AddLayout then adds a new design holding one layout designer to that project's design list.
 */
using System;
using System.IO;
using IXRARIX.BaseDesigner;
using IXRARIX.Project;

namespace CYRINO.Tests.BaseDesigner
{
    /// <summary>
    /// Builds a project in a fresh temporary folder the way the host program does.
    /// </summary>
    static class TestProject
    {
        public static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "bd027_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // The trailing slash is needed because Create builds every path by plain
            // concatenation, e.g. root + "project/" gives ".../bd027_xxx/project/".
            return dir + "/";
        }

        public static Project Create(string root)
        {
            Project project = new Project();
            // Any error the project reports through its UI is rethrown as an exception, so it
            // fails the running test.
            project.UI.UIHandleError += (msg, ex, src, other, handled) => { throw new Exception(msg, ex); };
            project.Properties.ProjectDataPath = root + "project/";
            project.Properties.ProjectProductsPath = root + "project/products/";
            project.Properties.CommonApplicationPath = root + "common/";
            project.Properties.CommonProductsPath = root + "common/products/";
            Directory.CreateDirectory(root + "common/products/");
            project.ProductSchedule.SetProject(project);
            project.FavManager = new FavoritesManager(project);
            project.FavManager.OpenFavorites(ProductManager.DefineProductMetaInfo(null, ProductManager.CurrentVersion));
            return project;
        }

        public static IXRARIX.BaseDesigner.BaseDesigner AddLayout(Project project, int designId, int designerId)
        {
            Design design = new Design("Level " + designId, "", designId, project);
            project.Designs.Add(design);
            // The designer gets its own id, separate from the design's id, and the fixed name
            // "layout".
            var layout = new IXRARIX.BaseDesigner.BaseDesigner("Layout", "", designerId, design, project) { DesignerName = "layout" };
            design.Designers.Add(layout);
            return layout;
        }
    }
}
