// Example for 027: the host's part of a designer session, in a console. Usage: BaseDesignerExample.exe [folder]
using System;
using System.Drawing;
using System.IO;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.Project;

class Program
{
    /// <summary>
    /// Builds a Project for console use: errors are printed, the four data paths sit under root,
    /// and the schedule and favourites manager are attached to it. Main calls it once to build and
    /// once to reopen, so both projects get the same paths.
    /// </summary>
    static Project NewProject(string root)
    {
        Project project = new Project();
        // Only the message and the exception are printed; the other three handler arguments are
        // ignored.
        project.UI.UIHandleError += (msg, ex, src, other, handled) => Console.WriteLine("error: " + msg + " " + ex);
        ProjectProperties p = project.Properties;
        // Path.Combine adds no trailing separator, so "/" is appended to make each path end in
        // one.
        p.ProjectDataPath = Path.Combine(root, "project") + "/";
        p.ProjectProductsPath = Path.Combine(root, "project", "products") + "/";
        p.CommonApplicationPath = Path.Combine(root, "common") + "/";
        p.CommonProductsPath = Path.Combine(root, "common", "products") + "/";
        project.ProductSchedule.SetProject(project);
        project.FavManager = new FavoritesManager(project);
        project.FavManager.OpenFavorites(ProductManager.DefineProductMetaInfo(null, ProductManager.CurrentVersion));
        return project;
    }

    /// <summary>
    /// Creates a designer named "Layout" with the given id and adds it to the design's Designers
    /// list; Main passes 2001 both times.
    /// </summary>
    static BaseDesigner AddLayout(Project project, Design design, int id)
    {
        BaseDesigner layout = new BaseDesigner("Layout", "", id, design, project) { DesignerName = "layout" };
        design.Designers.Add(layout);
        return layout;
    }

    [STAThread]
    static void Main(string[] args)
    {
        // With no argument, the data go to a BaseDesignerExample folder in the user's temp folder.
        string root = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "BaseDesignerExample");
        Directory.CreateDirectory(root);

        // build
        Project project = NewProject(root);
        Design design = new Design("Level 1", "first floor", 1001, project);
        project.Designs.Add(design);
        BaseDesigner layout = AddLayout(project, design, 2001);
        EntityManager em = layout.EntManager;
        // A 20 by 15 rectangle, given as its four corners in order at z 0.
        em.CreateRoom(new[] { new Vector3(0, 0, 0), new Vector3(20, 0, 0), new Vector3(20, 15, 0), new Vector3(0, 15, 0) }, "Office");
        em.CreateLine(new[] { new Vector3(0, 0, 0), new Vector3(20, 15, 0) });
        em.CreateArc(new Vector3(10, 7, 0), 3, 0, 180);
        em.CreateText(new Vector3(2, 2, 0), "North wall");
        // The Product returned by AddNewScheduleItem is the one given a catalog and maker and then
        // placed twice, so both locations refer to one schedule item.
        Product lum = project.ProductSchedule.AddNewScheduleItem(project.ProductSchedule.CreateLuminaire("A"));
        lum.Catalog = "LED-2X4";
        lum.Manufacturer = "Example";
        em.AddProductLocation(new Vector3(5, 5, 9), lum);
        em.AddProductLocation(new Vector3(15, 5, 9), lum);

        // save
        string scratch = project.Properties.ProjectDataPath;
        // The project is saved first, and then the layout writes its own data to its
        // DesignerDataPath.
        project.SaveProject(scratch, false, null);
        layout.designManager.Save(layout.DesignerDataPath, layout);

        // open again
        Project opened = NewProject(root);
        opened.OpenProject(scratch, false, null);
        // The design and layout are rebuilt with the same names and IDs (1001, 2001) as when
        // saving, before their data are read.
        Design design2 = new Design("Level 1", "first floor", 1001, opened);
        opened.Designs.Add(design2);
        BaseDesigner layout2 = AddLayout(opened, design2, 2001);
        layout2.designManager.OpenXML(layout2.DesignerDataPath, layout2);
        layout2.designManager.OpenEntities(layout2.DesignerDataPath, layout2);

        Console.WriteLine("Saved and opened: " + scratch);
        // Everything printed from here on comes from the reopened project, which shows what
        // survived the save.
        foreach (Product p in opened.ProductSchedule.GetSchedule(Product.ObjectType.Luminaire))
            Console.WriteLine("product {0} {1} {2}", p.Label, p.Type, p.Catalog);
        foreach (Room r in layout2.EntManager.GetRooms())
            Console.WriteLine("room {0} with {1} products", r.Label, layout2.EntManager.GetRoomProducts(r).Count);
        foreach (Entity e in layout2.EntManager.GetAllEntities())
            Console.WriteLine("entity {0} {1}", e.ID, e.GetType().Name);
        foreach (ProductCount c in opened.ProductSchedule.GetProjectQuantities(opened.Designs, true, true, false, false))
            Console.WriteLine("quantity {0} x {1}", c.Quantity, c.Catalog);
        // The audit runs on the reopened project, after all of the data have been loaded.
        foreach (AuditMessage m in new ConnectionAudit(opened).PerformAudit())
            Console.WriteLine("audit: {0} {1} {2}", m.Type, m.Title, m.Description);
    }
}
