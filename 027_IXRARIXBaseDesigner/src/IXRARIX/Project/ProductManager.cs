using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Common;
using ProtoBuf;
using ProtoBuf.Meta;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using ProductWebDocument = IXRARIX.BaseDesigner.Products.ProductWebDocument;
using Information = IXRARIX.BaseDesigner.Information;
using Rectangle = IXRARIX.BaseDesigner.Drawing.Rectangle;

namespace IXRARIX.Project
{
    /// <summary>
    /// Every lookup, add and quantity method works on the single schedule list; lookups take the
    /// first match in list order, so duplicate IDs, labels or catalogs resolve to the earliest
    /// entry.
    /// </summary>
    public class ProductManager
    {
        /// <summary>
        /// Owning project and source of the common and project product folders, the CAD importer,
        /// designers, connections and zone manager. It stays null after the parameterless
        /// constructor until SetProject is called, and most methods here dereference it.
        /// </summary>
        internal Project project;
        /// <summary>
        /// Ordered product list, serialized as field 1. SortScheduleCatalogAtoZ swaps in a new
        /// list, and the list-taking constructor stores the caller's list itself.
        /// </summary>
        private List<Information.Product> schedule;
        /// <summary>
        /// Hands out new product IDs. It is seeded from GetHighestID, so it is rebuilt whenever the
        /// schedule is replaced as a whole, as OnDeserialized does.
        /// </summary>
        IDManager IdentityManager;
        /// <summary>
        /// Serialized as field 2; created by the constructors and, if still null, by SetProject and
        /// by the schedule pass SetProject runs.
        /// </summary>
        public PanelManager PanelMgr;
        /// <summary>
        /// Per-catalog record of the last web document chosen as a spec sheet. It is null when no
        /// project properties were available, and each use checks for that.
        /// </summary>
        private LogPDFSelection pdfSelectionLog;

        /// <summary>
        /// Line weight given to entities on SSI SENSOR layers when SensorFromCAD imports a plan
        /// symbol; defaults to 2.
        /// </summary>
        public int Model2DLineWeight { get; set; } = 2;

        /// <summary>
        /// Builds an empty schedule that holds only the default wire types.
        /// </summary>
        public ProductManager(Project p)
        {
            project = p;

            // Runs before the schedule list is created, so GetHighestID sees a null schedule and
            // the seed is 0.
            IdentityManager = new IDManager(GetHighestID());
            schedule = new List<Information.Product>();
            PanelMgr = new PanelManager(p);
            // Must follow both the schedule and IdentityManager assignments, because it adds wire
            // products through AddItem with IDs from GetNewID.
            CreateDefaultWireTypes();

            // The PDF log is only made when a project with properties exists; without it
            // AddNewScheduleItem skips reusing logged spec sheet choices and SetLinkedSpecSheet
            // records nothing.
            if (p != null)
            {
                if (p.Properties != null)
                {
                    pdfSelectionLog = new LogPDFSelection(p.Properties.CommonProductsPath);
                }
            }
        }

        /// <summary>
        /// Wraps an existing product list. The list is stored, not copied, so later changes by
        /// either side are seen by both. IDs continue from the highest ID in that list, and unlike
        /// the first constructor no default wire types are added here.
        /// </summary>
        public ProductManager(Project p, List<Information.Product> products)
        {
            project = p;
            schedule = products;

            IdentityManager = new IDManager(GetHighestID());
            PanelMgr = new PanelManager(p);

            if (p != null)
            {
                if (p.Properties != null)
                {
                    pdfSelectionLog = new LogPDFSelection(p.Properties.CommonProductsPath);
                }
            }
        }

        /// <summary>
        /// Leaves project, IdentityManager, PanelMgr and the PDF log null. OnDeserialized restores
        /// the ID manager and SetProject the rest, so methods that add products or read project
        /// paths need those to run first.
        /// </summary>
        public ProductManager()
        {
            schedule = new List<Information.Product>();
        }

        /// <summary>
        /// Attaches a project, typically after loading. project.Properties must be non-null because
        /// the PDF log is built from its common products path. Returns the same project that was
        /// passed in.
        /// </summary>
        public Project SetProject(Project project)
        {
            this.project = project;
            pdfSelectionLog = new LogPDFSelection(project.Properties.CommonProductsPath);

            // Runs after the project is assigned because this pass regenerates symbols and syncs
            // files using the project's folders.
            FixOlderFiles();

            // An existing panel manager, such as one restored from the saved file, is kept and
            // only repointed at the project.
            if (PanelMgr == null) PanelMgr = new PanelManager(project);
            else PanelMgr.SetProjectReference(project);

            return this.project;
        }

        /// <summary>
        /// Brings loaded schedule entries up to the current rules: panel controls without panel
        /// properties get them, and each product gets a data folder, before PDFs are synced from
        /// the common folder.
        /// </summary>
        private void FixOlderFiles()
        {
            // GetSchedule returns a copy, so RegenerateSymbols adding default wire products to the
            // schedule during this loop does not disturb the enumeration.
            foreach (Information.Product p in GetSchedule(null))
            {
                // Matches control products whose catalog starts with "npanel" in any letter case
                // and that have no PanelProperties yet.
                if (p.Type != Information.Product.ObjectType.Luminaire && p.Type == Information.Product.ObjectType.Control && p.Catalog.ToLower().StartsWith("npanel") && p.GetProperty<PanelProperties>() == null)
                {
                    // Panel properties are set first, then symbols are reloaded from the product's
                    // files, then any relay properties are dropped, so the product ends up with
                    // panel rather than relay properties.
                    p.DeterminePanelProperties();
                    RegenerateSymbols(p);
                    p.RemoveProperty<RelayProperties>();

                    // Connectivity is rebuilt only when the product already had it, so the new
                    // values follow the panel properties just added.
                    if (p.GetProperty<ConnectivityProperties>() != null)
                    {
                        p.RemoveProperty<ConnectivityProperties>();
                        DetermineConnectivityProperties.ForProduct(p);
                    }
                }

                // A product with no data folder gets a unique "custom\" folder name and an empty
                // spec sheet name, which ProductHasSpecSheetSelected then reports as not selected.
                if (string.IsNullOrEmpty(p.DataPath))
                {
                    p.DataPath = "custom\\" + System.Guid.NewGuid().ToString();
                    p.SpecSheetFile = "";
                }
            }

            if (PanelMgr == null) PanelMgr = new PanelManager(project);
            // Only PDF files are compared here; SyncProductFilesToProject holds the size-based
            // copy rule.
            SyncProductFilesToProject("*.pdf");
        }

        /// <summary>
        /// Cache of thumbnail images made at size 24, keyed by product ID. An entry stays until
        /// ClearThumbnail removes it, so after a symbol changes the old image is returned until the
        /// entry is cleared.
        /// </summary>
        Dictionary<int, Image> Thumbnails24 = new Dictionary<int, Image>();
        /// <summary>
        /// Returns the cached image or renders one from the plan symbol and caches it. When the
        /// product is missing or has no plan symbol it returns null without caching, so the next
        /// call tries again.
        /// </summary>
        public Image GetThumbnail(int id)
        {
            if (Thumbnails24.ContainsKey(id)) return Thumbnails24[id];
            Information.Product P = GetProduct(id);
            if (P != null && P.Model2D != null && P.Model2D.Symbol != null)
            {
                Image I = ToGDIimageHelper.CreateEntityImage(P.Model2D.Symbol, 24);
                Thumbnails24[id] = I;
                return I;
            }
            return null;
        }
        /// <summary>
        /// Drops one cached thumbnail so the next GetThumbnail call renders it from the current
        /// symbol; an unknown ID is ignored.
        /// </summary>
        public void ClearThumbnail(int id)
        {
            if (Thumbnails24.ContainsKey(id))
            {
                Thumbnails24.Remove(id);
            }
        }

        /// <summary>
        /// Returns a new array each time, so callers can iterate it while products are added or
        /// removed; the products in it are the schedule's own instances, so editing them edits the
        /// schedule.
        /// </summary>
        public Information.Product[] Items
        {
            get
            {
                return schedule.ToArray();
            }
        }

        /// <summary>
        /// True only when the schedule exists and holds at least one product; the built-in wire
        /// types count too.
        /// </summary>
        public bool hasItems
        {
            get
            {
                if (schedule != null && schedule.Count() > 0)
                {
                    return true;
                }
                else return false;
            }
        }

        /// <summary>
        /// Attempts to add a new schedule item by copying. Also attempts to file all linked files
        /// into project folder. The ID value will be overwritten
        /// </summary>
        /// <param name="product"></param>
        /// <returns>the new schedule item</returns>
        public Information.Product AddNewScheduleItem(Information.Product product)
        {
            return AddNewScheduleItem(product, IdentityManager.GetNewID());
        }
        /// <summary>
        /// Overload that takes the ID from the caller; nothing here checks that the ID is unused in
        /// the schedule. The copy, not the passed product, is what gets stored and returned.
        /// </summary>
        internal Information.Product AddNewScheduleItem(Information.Product product, int ID)
        {
            // CopyProduct builds the new instance under the given ID; every later step changes
            // only the copy.
            Information.Product newP = Information.Product.CopyProduct(ID, product);

            if (!string.IsNullOrEmpty(newP.Model2DFile))
            {
                // The path is built by plain concatenation, so ProjectProductsPath is expected to
                // end with a separator. When the file is missing, Model2DFromCAD returns false and
                // Model2D stays as CopyProduct set it.
                Model2DFromCAD(project.Properties.ProjectProductsPath + newP.Model2DFile, newP);
            }

            // The spec sheet is copied from the common folder into the same relative DataPath
            // under the project folder, and only when the source file exists; a missing source is
            // skipped without error.
            if (!string.IsNullOrEmpty(newP.DataPath))
            {
                //only do this if there is a specific doc
                if (!string.IsNullOrEmpty(newP.SpecSheetFile))
                {
                    //if the filepath doesnt exist, dont try to move it
                    if (File.Exists(Path.Combine(project.Properties.CommonProductsPath, Path.Combine(newP.DataPath, newP.SpecSheetFile))))
                    {
                        FileIO.CopyFile(
                            Path.Combine(project.Properties.CommonProductsPath, Path.Combine(newP.DataPath, newP.SpecSheetFile)),
                            Path.Combine(project.Properties.ProjectProductsPath, Path.Combine(newP.DataPath, newP.SpecSheetFile)));
                    }
                }
            }

            // When the copy has no spec sheet but offers linked web documents, the last document
            // logged for its catalog is reused if the copy still lists one with the same URL and
            // filename.
            if (string.IsNullOrEmpty(newP.SpecSheetFile) && newP.LinkedSpecSheetFiles != null && pdfSelectionLog != null)
            {
                ProductWebDocument pwd = pdfSelectionLog.GetLastSelection(newP.Catalog);
                if (pwd != null)
                {
                    foreach (ProductWebDocument linked in newP.LinkedSpecSheetFiles)
                    {
                        // Both URL and filename must match; every matching entry calls
                        // SetLinkedSpecSheet, which downloads the file and sets the spec sheet
                        // fields.
                        if (linked.URL == pwd.URL && linked.Filename == pwd.Filename)
                        {
                            SetLinkedSpecSheet(newP, linked);
                        }
                    }
                }
            }

            // Device properties are worked out on the copy before it enters the schedule:
            // connectivity first, then relay, luminaire and panel properties and the emergency
            // flag.
            DetermineConnectivityProperties.ForProduct(newP);
            newP.DetermineRelayProperties();
            newP.DetermineLuminaireProperties();
            newP.DeterminePanelProperties();
            newP.DetermineIsEmergency();

            // New items are appended, so list order is insertion order until
            // SortScheduleCatalogAtoZ runs.
            schedule.Add(newP);
            return newP;
        }

        /// <summary>
        /// Queues the riser import on the thread pool and returns at once. RiserModel is filled in
        /// later, nothing here reports completion, and callers cannot count on it being set when
        /// this returns. Nothing is queued when a riser is already loaded.
        /// </summary>
        public void LoadRiserInBackground(Information.Product product)
        {
            if (product.RiserModel == null)
            {
                ThreadPool.QueueUserWorkItem((a) =>
                {
                    if (!string.IsNullOrEmpty(product.RiserModelFile))
                    {
                        ModelRiserFromCAD(project.Properties.ProjectProductsPath + product.RiserModelFile, product);
                    }
                }, null);
            }
        }
        /// <summary>
        /// Blocking counterpart of LoadRiserInBackground; does nothing when a riser is already
        /// loaded or no riser file is named.
        /// </summary>
        public void LoadRiserInCurrentThread(Information.Product product)
        {
            if (product.RiserModel == null)
            {
                if (!string.IsNullOrEmpty(product.RiserModelFile))
                {
                    ModelRiserFromCAD(project.Properties.ProjectProductsPath + product.RiserModelFile, product);
                }
            }
        }

        /// <summary>
        /// Creates and appends a placeholder control with a square plan symbol and a generic riser
        /// chosen by the property type; a null aProp gives a product with the Button_Station riser
        /// and a "BX" label.
        /// </summary>
        public Information.Product AddNewCustomControl(DeviceProperties aProp)
        {
            // The label given here is ConvertInttoAlpha of the current control count followed by
            // the text "1", but it is overwritten a few lines below.
            Information.Product newP = new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Control, StringHelper.ConvertInttoAlpha(GetSchedule((Information.Product.ObjectType?)Information.Product.ObjectType.Control).Length) + 1.ToString());
            newP.Manufacturer = "Not Specified";
            newP.Catalog = "";
            newP.ShortDescription = "";

            newP.Model2D = CreateDefaultSymbol();

            // Label is "BX" plus NextLabelNumber for the "BX" prefix; for example, existing labels
            // BX1 and BX4 give BX5, provided IntFromDirtyString reads 1 and 4 from them.
            newP.Label = ControlLabelFromCatalog("", "BX", true);
            if (aProp != null)
            {
                // Relay products get relay properties, the Relay riser from the common folder and
                // a "PX" label numbered the same way.
                if (aProp is RelayProperties)
                {
                    newP.SetRelayProperties();
                    ModelRiserFromCAD(project.Properties.CommonProductsPath + @"Generic Risers\Relay.dwg", newP);
                    newP.Label = ControlLabelFromCatalog("", "PX", true);
                }
                else if (aProp is OccupancySensorProperties)
                {
                    // An occupancy property is attached only when both its field-of-view and ring
                    // symbol sets are present; otherwise the product still gets the Sensor riser
                    // and an "OX" label but no occupancy properties.
                    OccupancySensorProperties prop = (OccupancySensorProperties)aProp;

                    if (prop.FieldOfViewSymbols != null && prop.RingSymbols != null)
                    {
                        newP.Properties.Add(prop);
                    }

                    ModelRiserFromCAD(project.Properties.CommonProductsPath + @"Generic Risers\Sensor.dwg", newP);
                    newP.Label = ControlLabelFromCatalog("", "OX", true);
                }
            }
            else
            {
                // Reached only for a null aProp. A non-null property of any other type matches
                // neither branch above, so that product keeps the "BX" label and gets no riser.
                ModelRiserFromCAD(project.Properties.CommonProductsPath + @"Generic Risers\Button_Station.dwg", newP);

            }

            // A fresh GUID folder under "custom\" keeps each custom product's files apart; the
            // spec sheet name starts empty.
            newP.DataPath = "custom\\" + System.Guid.NewGuid().ToString();
            newP.SpecSheetFile = "";
            schedule.Add(newP);
            return newP;
        }

        /// <summary>
        /// Creates and appends a placeholder luminaire labelled with the first free luminaire
        /// letter label, with a square plan symbol, the generic Fixture riser and luminaire
        /// properties.
        /// </summary>
        public Information.Product AddNewCustomLuminaire()
        {
            Information.Product newP = new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Luminaire, GetNextLuminaireLabel());
            newP.Manufacturer = "Not Specified";
            newP.Catalog = "";
            newP.ShortDescription = "";

            newP.Model2D = CreateDefaultSymbol();
            ModelRiserFromCAD(project.Properties.CommonProductsPath + @"Generic Risers\Fixture.dwg", newP);

            newP.DataPath = "custom\\" + System.Guid.NewGuid().ToString();
            newP.SpecSheetFile = "";
            newP.SetLuminaireProperties();
            schedule.Add(newP);
            return newP;
        }

        /// <summary>
        /// Regenerates all symbols of a product that already exists
        /// (as opposed to CreateControl, CreateLuminaire and CreateWire creating a product)
        /// </summary>
        /// <param name="product"></param>
        /// <returns></returns>
        public Information.Product RegenerateSymbols(Information.Product product)
        {
            // Plan symbols are reread from the project products folder; a product without a plan
            // file keeps its current Model2D.
            if (!string.IsNullOrEmpty(product.Model2DFile))
            {
                Model2DFromCAD(project.Properties.ProjectProductsPath + product.Model2DFile, product);

                if (product.Model2D != null)
                {
                    // The wipeout is added after the import because a successful import replaces
                    // Model2D; it is skipped when Model2D is null.
                    if (product.UseWipeoutPlan)
                    {
                        BaseDesigner.EntityManager.EntityManager.AddWipeOut(product.Model2D);
                    }
                }
            }

            // The riser is reread only when a riser file is named; a missing file leaves
            // RiserModel as it was.
            if (!string.IsNullOrEmpty(product.RiserModelFile))
                ModelRiserFromCAD(project.Properties.ProjectProductsPath + product.RiserModelFile, product);

            // For any wire product, the default wire types are ensured and then CAT5e, A4 and DMX
            // get their built-in line styles and colours back, whichever wire was passed in; LV,
            // LINE and USB are not reset here.
            if (product.Type == Information.Product.ObjectType.Wire)
            {
                CreateDefaultWireTypes();

                // CAT5e is found by label and then type-checked, A4 by label and wire type, DMX by
                // label alone.
                Information.Product s = schedule.Where(x => (x.Label == "CAT5e")).FirstOrDefault();
                if (s != null && s.Type == Information.Product.ObjectType.Wire)
                    s.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.SOLID),
                        Color.FromArgb(70, 184, 218));

                Information.Product a = schedule.Where(x => (x.Label == "A4" && x.Type == Information.Product.ObjectType.Wire)).FirstOrDefault();
                if (a != null && a.Type == Information.Product.ObjectType.Wire)
                    a.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.DASHED),
                        Color.FromArgb(251, 131, 250));

                Information.Product DMX = schedule.Where(x => (x.Label == "DMX")).FirstOrDefault();
                if (DMX != null)
                    DMX.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.DASHDOT),
                        Color.FromArgb(254, 191, 1));
            }

            // Returns the same instance that was passed in, now updated.
            return product;
        }

        public void RegenerateAllSymbols()
        {
            // Iterates a snapshot because regenerating a wire can add default wire products to the
            // schedule, and changing the list under a foreach over it would throw.
            foreach (Information.Product p in schedule.ToArray())
            {
                RegenerateSymbols(p);
            }
        }

        /// <summary>
        /// Rebuilds derived device properties for every product while keeping occupancy sensor
        /// properties, which carry ring and field-of-view symbols and are not recomputed here.
        /// </summary>
        public void RegenerateAllDeviceProperties()
        {
            foreach (Information.Product p in schedule)
            {
                // Properties to drop are collected first and removed in a second loop, so the
                // collection is not changed while it is being enumerated.
                List<DeviceProperties> devicesOnly = new List<DeviceProperties>();
                foreach (DeviceProperties prop in p.Properties)
                {
                    if (!(prop is OccupancySensorProperties))
                    {
                        devicesOnly.Add(prop);
                    }
                }
                foreach (DeviceProperties prop in devicesOnly)
                {
                    p.Properties.Remove(prop);
                }

                // Controls regain relay and panel properties and luminaires regain luminaire
                // properties; every type, wires included, then gets connectivity and the emergency
                // flag recomputed.
                switch (p.Type)
                {
                    case Information.Product.ObjectType.Control:
                        p.DetermineRelayProperties();
                        p.DeterminePanelProperties();
                        break;
                    case Information.Product.ObjectType.Luminaire:
                        p.DetermineLuminaireProperties();
                        break;
                }

                DetermineConnectivityProperties.ForProduct(p);
                p.DetermineIsEmergency();
            }
        }

        /// <summary>
        /// Appends as is, with no copy, no new ID and no property determination; used for the
        /// built-in wire types and the sample products.
        /// </summary>
        private Information.Product AddItem(Information.Product product)
        {
            schedule.Add(product);
            return product;
        }

        public Information.Product UpdateItem(Information.Product product)
        {
            return product;
        }

        /// <summary>
        /// Rereads both the plan and riser models from the project products folder; each read
        /// returns quietly when its file does not exist.
        /// </summary>
        public void ReadModel(Information.Product product)
        {
            Model2DFromCAD(project.Properties.ProjectProductsPath + product.Model2DFile, product);
            ModelRiserFromCAD(project.Properties.ProjectProductsPath + product.RiserModelFile, product);
        }

        /// <summary>
        /// Deletes every placed instance of the product from each layout designer, along with the
        /// wire changes that causes, then drops the product from the schedule.
        /// </summary>
        public void RemoveItem(int productID)
        {
            Information.Product p = GetProduct(productID);

            if (p != null)
            {
                foreach (BaseDesigner.BaseDesigner d in project.GetLayoutDesigners())
                {
                    // Inserts are matched by the schedule ID, not by ProductID.
                    ProductInsert[] productsToDelete = d.designManager.Entities.GetProductsByProductID(p.ID);
                    if (productsToDelete != null && productsToDelete.Length > 0)
                    {
                        EntityChanges changes = new EntityChanges();

                        // The inserts leave the entity manager first; WireDeleted then reports,
                        // for this designer, which wires were removed, modified or added because
                        // of them.
                        d.designManager.Entities.RemoveEntities(productsToDelete);
                        var wiresChanged = d.project.Connections.WireDeleted(productsToDelete, d.DesignerID);

                        changes.RemovedEnts(wiresChanged
                            .Removed(d.DesignerID));
                        changes.ModifiedEnts(wiresChanged
                            .Modified(d.DesignerID));
                        changes.AddedEnts(wiresChanged
                            .Added(d.DesignerID));

                        // Wire end points are recomputed after the wire changes, and any entities
                        // this touches are recorded as modified.
                        List<Entity> affectedEntities = d.project.Connections.UpdateConnectionEndPoints(d.DesignerID);
                        if (affectedEntities != null)
                        {
                            changes.ModifiedEnts(affectedEntities.ToArray());
                        }

                        // The zone manager drops the deleted inserts before the collected
                        // removals, which now include the wires, are taken out of the entity
                        // manager in one call.
                        d.project.ZoneManager.ProductsRemoved(productsToDelete, d.DesignerID);
                        changes.RemovedEnts(productsToDelete);
                        d.designManager.Entities.RemoveEntities(changes.Removed);

                        // Redraws the designer and raises the property-changed event only for
                        // designers that held instances of the product.
                        d.RefreshDesigner();
                        d.UI.RaiseDesignerPropsChanged(d);
                    }
                }
            }

            // Runs even when no designer held an instance, so unplaced products are removed too.
            schedule.Remove(p);
        }

        /// <summary>
        /// Removes only the schedule entry; placed inserts of the product stay in the designs,
        /// unlike with RemoveItem.
        /// </summary>
        public void RemoveProductFromSchedule(Information.Product prod)
        {
            schedule.Remove(prod);
        }

        /// <summary>
        /// GetSchedule returns a copy, which is why removing from the schedule inside this loop is
        /// allowed.
        /// </summary>
        public void RemoveProductTypeFromSchedule(Information.Product.ObjectType kind)
        {
            var items = GetSchedule(kind);
            foreach (var i in items)
            {
                schedule.Remove(i);
            }
        }

        /// <summary>
        /// OrderBy is stable, so products with equal catalogs keep their relative order; the
        /// schedule field then points at a new list.
        /// </summary>
        public void SortScheduleCatalogAtoZ()
        {
            schedule = schedule.OrderBy(x => x.Catalog).ToList();
        }

        /// <summary>
        /// Position in the current list order, or -1 when the product is not in the schedule.
        /// </summary>
        public int GetIndexOfProduct(Information.Product prod)
        {
            return schedule.IndexOf(prod);
        }

        /// <summary>
        /// A null kind returns every product; either way the result is a new array, so later
        /// schedule changes do not show in it.
        /// </summary>
        public Information.Product[] GetSchedule(Information.Product.ObjectType? kind = null)
        {
            if (schedule != null && kind != null)
            {
                return schedule.Where(x => (x.Type == kind)).ToArray();
            }
            return schedule.ToArray();
        }

        /// <summary>
        /// First product with this schedule ID, or null.
        /// </summary>
        public Information.Product GetProduct(int id)
        {
            return schedule.Where(x => (x.ID == id)).FirstOrDefault();
        }

        /// <summary>
        /// Imports a CAD file through the project's CAD controller into a new entity manager, using
        /// the project temp folder and the given scale; the private importers here pass 1.
        /// </summary>
        public BaseDesigner.EntityManager.EntityManager ModelFromCAD(string cadFilename, double scaleFactor)
        {
            return project.CADController.ImportCADFile(cadFilename, project.Properties.ProjectTempPath, scaleFactor);
        }

        /// <summary>
        /// Looks up by ProductID, which is separate from the schedule ID; zero or negative values
        /// return null without searching.
        /// </summary>
        public Information.Product GetProductByProductID(int productID)
        {
            if (productID > 0)
            {
                return schedule.Where(x => (x.ProductID == productID)).FirstOrDefault();
            }
            else return null;
        }
        /// <summary>
        /// Same as the single-argument overload but also requires an exact, case-sensitive label
        /// match.
        /// </summary>
        public Information.Product GetProductByProductID(int productID, string label)
        {
            if (productID > 0)
            {
                return schedule.Where(x => (x.ProductID == productID && x.Label == label)).FirstOrDefault();
            }
            else return null;
        }

        /// <summary>
        /// Both values must be non-null; matching is exact and case-sensitive.
        /// </summary>
        public Information.Product GetProductByCatalogAndLabel(string catalog, string label)
        {
            if (catalog != null && label != null)
            {
                return schedule.Where(x => (x.Catalog == catalog && x.Label == label)).FirstOrDefault();
            }
            else return null;
        }

        /// <summary>
        /// Exact, case-sensitive label match; first in list order.
        /// </summary>
        public Information.Product GetProductByLabel(string lbl)
        {
            return schedule.Where(x => (x.Label == lbl)).FirstOrDefault();
        }

        public Information.Product GetProductByCatalog(string cat)
        {
            return schedule.Where(x => (x.Catalog == cat)).FirstOrDefault();
        }

        /// <summary>
        /// Counts controls across all project designs, since the null design list means all, and
        /// reports whether any placed control's catalog starts with cat, ignoring case; products
        /// with no placed instances do not count because Quantity must be above zero.
        /// </summary>
        public bool HasControlThatStartWith(string cat)
        {
            if (GetProjectQuantities(null, true, false, false).
                    Where(x => (x.Quantity > 0 &&
                        x.Catalog.ToLowerInvariant().StartsWith(cat.ToLowerInvariant()))).FirstOrDefault() != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same count as HasControlThatStartWith, but the whole manufacturer name must equal brand,
        /// ignoring case.
        /// </summary>
        public bool HasControlThatFromBrand(string brand)
        {
            if (GetProjectQuantities(null, true, false, false).
                    Where(x => (x.Quantity > 0 &&
                        x.Manufacturer.ToLowerInvariant() == brand.ToLowerInvariant())).FirstOrDefault() != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Case-insensitive substring search on catalog over the schedule, skipping wire products.
        /// An empty cat matches every non-wire product.
        /// </summary>
        public List<Information.Product> SearchProductsByCatalog(string cat)
        {
            List<Information.Product> fillProducts = new List<Information.Product>();
            cat = cat.ToLowerInvariant();

            foreach (Information.Product p in schedule)
            {
                if (p.Type != Information.Product.ObjectType.Wire)
                {
                    if (p.Catalog.ToLowerInvariant().Contains(cat))
                    {
                        fillProducts.Add(p);
                    }   
                }
            }
            return fillProducts;
        }

        /// <summary>
        /// Layout has no case in GetProductSymbol, so requesting it returns the block as first
        /// built.
        /// </summary>
        public enum SymbolVariation { Plan, Schematic, Image, Layout }
        /// <summary>
        /// Return the product symbol, defaulting to "out of date" symbol if 2d is not available
        /// </summary>
        /// <param name="id"></param>
        /// <returns>Returns default symbol is there is a problem or not found</returns>
        public BlockDefinition GetProductSymbol(int id, ProductManager.SymbolVariation symbol)
        {
            // Unknown IDs return null rather than a default symbol.
            Information.Product prod = schedule.Where(x => (x.ID == id)).FirstOrDefault();

            if (prod != null)
            {
                // Starting block holding one rectangle entity; the cases below may replace its
                // symbol and attributes.
                Entity[] defSym = new Entity[] { new Rectangle(1, new Vector3(0, 0, 0), 2, 2) };
                BlockDefinition result = new BlockDefinition(-1, defSym);
                switch (symbol)
                {
                    case SymbolVariation.Plan:
                        // Uses the cached plan symbol when present; otherwise loads it from the
                        // plan file, which also caches it on the product for later calls.
                        if (prod.Model2D != null && prod.Model2D.Symbol != null)
                        {
                            result.Symbol = prod.Model2D.Symbol;
                            if (prod.Model2D.Attributes != null)
                                result.Attributes = prod.Model2D.Attributes;
                        }
                        else if (prod.Model2DFile != null && File.Exists(project.Properties.ProjectProductsPath + prod.Model2DFile))
                        {
                            Model2DFromCAD(project.Properties.ProjectProductsPath + prod.Model2DFile, prod);
                            if (prod.Model2D != null && prod.Model2D.Symbol != null)
                            {
                                result.Symbol = prod.Model2D.Symbol;
                                if (prod.Model2D.Attributes != null)
                                    result.Attributes = prod.Model2D.Attributes;
                            }
                        }

                        // When nothing loaded, a text box names the problem; for label "A" the
                        // text reads "A layout missing".
                        if (result.Symbol == null)
                            result.Symbol = CreateDefaultSymbol(prod.Label + " layout missing");

                        break;
                    case SymbolVariation.Schematic:
                        // Schematic follows the same steps with the riser model and riser file,
                        // falling back to the label followed by "riser missing".
                        if (prod.RiserModel != null && prod.RiserModel.Symbol != null)
                        {
                            result.Symbol = prod.RiserModel.Symbol;
                            if (prod.RiserModel.Attributes != null)
                                result.Attributes = prod.RiserModel.Attributes;
                        }
                        else if (prod.RiserModelFile != null && File.Exists(project.Properties.ProjectProductsPath + prod.RiserModelFile))
                        {
                            ModelRiserFromCAD(project.Properties.ProjectProductsPath + prod.RiserModelFile, prod);
                            if (prod.RiserModel != null && prod.RiserModel.Symbol != null)
                            {
                                result.Symbol = prod.RiserModel.Symbol;
                                if (prod.RiserModel.Attributes != null)
                                    result.Attributes = prod.RiserModel.Attributes;
                            }
                        }

                        if (result.Symbol == null)
                            result.Symbol = CreateDefaultSymbol(prod.Label + " riser missing");
                        break;
                    case SymbolVariation.Image:
                        // Image hands back the product's Image as the symbol directly, with no
                        // fallback when it is null.
                        result.Symbol = prod.Image;
                        break;
                }
                return result;
            }
            return null;
        }
        /// <summary>
        /// Returns a generic symbol to say something is missing
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        private Entity[] CreateDefaultSymbol(string type)
        {
            // Builds a two-entity placeholder: a text line with the message and a 4.2894 by 2.5583
            // rectangle. The text base point is offset from the rectangle's half sizes, giving x =
            // -2.1447 + 0.6283 = -1.5164 and y = -1.27915 + 0.9048 = -0.37435.
            Text t = new Text(1);
            t.Content = type;
            t.Font = new Font("Arial", 0.125f);
            t.HorizontalAlignment = Text.HAlign.Left;
            t.VerticalAlignment = Text.VAlign.Center;
            Rectangle r = new Rectangle(2);
            r.Width = 4.2894;
            r.Length = 2.5583;
            t.Basepoint = new Vector3(-r.Width / 2 + 0.6283, -r.Length / 2 + 0.9048, 0);
            return new Entity[] { t, r };
        }
        /// <summary>
        /// Returns a generic (2x2) square symbol
        /// </summary>        
        /// <returns></returns>
        private BlockDefinition CreateDefaultSymbol()
        {
            // Single-rectangle plan symbol with width and length 2, used as the starting plan
            // symbol of new custom controls and luminaires.
            Rectangle r = new Rectangle(2);
            r.Width = 2;
            r.Length = 2;
            return new BlockDefinition(-1, new Entity[] { r });
        }

        /// <summary>
        /// Largest schedule ID, or 0 when the schedule is null or empty; the value seeds IDManager.
        /// </summary>
        private int GetHighestID()
        {
            int a = 0;
            if (schedule != null)
            {
                foreach (Information.Product p in schedule)
                {
                    if (p.ID > a)
                        a = p.ID;
                }
            }

            return a;
        }

        /// <summary>
        /// Returns the first gap in the letter labels of luminaires, checking ConvertInttoAlpha(1)
        /// upward; a null lums means every luminaire in the schedule, and an empty set gives "A".
        /// </summary>
        public string GetNextLuminaireLabel(Information.Product[] lums = null)
        {
            if (lums == null)
            {
                lums = GetSchedule(Information.Product.ObjectType.Luminaire);
            }

            if (lums.Length > 0)
            {
                // Only positions 1 to the luminaire count are tried. With three luminaires
                // labelled ConvertInttoAlpha(1), ConvertInttoAlpha(3) and some other text, the
                // loop returns ConvertInttoAlpha(2).
                for (int i = 0; i < lums.Length; ++i)
                {
                    string aLbl = StringHelper.ConvertInttoAlpha(i + 1);

                    Information.Product lum = lums.Where(x => (x.Label == aLbl)).FirstOrDefault();
                    if (lum == null)
                    {
                        return aLbl;
                    }
                }
                // Reached when each of positions 1 to n is taken by one of the n luminaires; the
                // result is then ConvertInttoAlpha(n + 1).
                return StringHelper.ConvertInttoAlpha(lums.Length + 1);
            }
            else return "A";
        }

        /// <summary>
        /// A non-empty currentLabel is kept as the base; otherwise the static overload is called
        /// with an empty manufacturer, which gives the first three characters of catalog. With
        /// appendnumber the next number is added.
        /// </summary>
        public string ControlLabelFromCatalog(string catalog, string currentLabel, bool appendnumber)
        {
            string result = "";
            if (!string.IsNullOrEmpty(currentLabel))
            {
                result = currentLabel;
            }
            else
            {
                result = ControlLabelFromCatalog("", catalog, schedule);
            }
            if (appendnumber)
            {
                // The number is looked up for currentLabel, not for the computed base. With
                // catalog "nPP16" and an empty currentLabel, NextLabelNumber gets an empty prefix,
                // returns 1, and the result is "nPP1".
                result = $"{result}{NextLabelNumber(currentLabel, schedule)}";
            }
            return result;
        }

        /// <summary>
        /// manufacturer and catalog must not be null. Listed manufacturer names get a
        /// brand-specific prefix, and two-character prefixes receive the next free number among
        /// products, while prefixes of any other length are returned bare.
        /// </summary>
        public static string ControlLabelFromCatalog(string manufacturer, string catalog, List<Information.Product> products)
        {
            string man = manufacturer.ToLowerInvariant();
            if (man == "sensor switch" ||
                man == "nlight" ||
                man == "xpoint" ||
                man == "fresco" || 
                man == "synergy" ||
                man == "lighting controls & design"
                )
            {
                string prefix = "";
                // Within the listed names, each branch picks that name's prefix rule; a listed
                // name without its own branch uses LableFromCatalog.
                if (man == "xpoint")
                {
                    prefix = "XP";
                }
                else if (man == "roam" || man == "roamview")
                {
                    prefix = "RM";
                }
                else if(man == "fresco")
                {
                    prefix = Information.Product.FrescoLabelFromCatalog(catalog);
                }
                else if (man == "lighting controls & design")
                {
                    prefix = Information.Product.LCandDLabelFromCatalog(catalog);
                }
                else
                {
                    prefix = Information.Product.LableFromCatalog(catalog);
                }

                // For example, a prefix "XP" with existing labels XP1 and XP2 gives "XP3",
                // provided IntFromDirtyString reads 1 and 2 from them.
                if (prefix.Length == 2)
                    return prefix + NextLabelNumber(prefix, products).ToString();
                else
                    return prefix;
            }
            else
            {
                // Unlisted manufacturers, the empty string included, get the first three
                // characters of the catalog, or the whole catalog when it has three or fewer.
                if (catalog.Length > 3)
                {
                    return catalog.Substring(0, 3);
                }
                else return catalog;
            }
        }

        /// <summary>
        /// Labels longer than two characters are grouped by their first two characters; only a
        /// two-character lblstart can match a group, and any other start yields 1.
        /// </summary>
        private static int NextLabelNumber(string lblstart, List<Information.Product> products)
        {
            int result = -1;
            if (products != null)
            {
                Dictionary<string, List<Information.Product>> products2 =
                    products.Where(x => (x.Label.Length > 2)).
                    GroupBy(x => x.Label.Substring(0, 2)).
                    ToDictionary(group => group.Key, group => group.ToList());

                if (products2.ContainsKey(lblstart))
                {
                    foreach (Information.Product p in products2[lblstart])
                    {
                        // The highest number found, plus one, is returned; for labels PX2 and PX9
                        // that is 10, provided IntFromDirtyString reads 2 and 9.
                        int aResult = p.Label.IntFromDirtyString();
                        if (aResult > result)
                        {
                            result = aResult;
                        }
                    }
                    // When no label in the group yields a positive number, the group size plus one
                    // is used instead; for two such labels that is 3.
                    if (result > 0)
                    {
                        return result + 1;
                    }
                    else
                    {
                        return products2[lblstart].Count() + 1;
                    }
                }
            }
            // Returned for a null list or for a prefix that no label starts with.
            return 1; //starting position
        }

        /// <summary>
        /// Unknown IDs report Control rather than failing.
        /// </summary>
        public Information.Product.ObjectType GetObjectType(int id)
        {
            Information.Product a = schedule.Where(x => (x.ID == id)).FirstOrDefault();
            if (a != null)
                return a.Type;
            return Information.Product.ObjectType.Control;
        }

        /// <summary>
        /// The Create helpers only allocate a new ID; the product is not added to the schedule,
        /// which AddItem or the caller must do.
        /// </summary>
        public Information.Product CreateControl(string label)
        {
            return new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Control, label);
        }
        public Information.Product CreateLuminaire(string label)
        {
            return new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Luminaire, label);
        }
        public Information.Product CreateWire(string label)
        {
            return new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Wire, label);
        }

        /// <summary>
        /// Finds the default wire by the label "CAT5e", whatever its type, and adds one when
        /// absent, so this call can grow the schedule.
        /// </summary>
        public Information.Product GetDefaultWireType()
        {
            Information.Product p = schedule.Where(x => (x.Label == "CAT5e")).FirstOrDefault();
            if (p == null)
            {
                return CreateDefaultWireType();
            }
            else return p;
        }

        /// <summary>
        /// Appends a CAT5e wire with a solid line style and its fixed colour.
        /// </summary>
        private Information.Product CreateDefaultWireType()
        {
            Information.Product newP = AddItem(CreateWire("CAT5e"));
            if(newP != null)
            {
                newP.Catalog = "CAT5e";
                newP.ShortDescription = "Pre-terminated CAT5e cable";

                newP.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.SOLID),
                    Color.FromArgb(70, 184, 218));
            }
            return newP;
        }

        /// <summary>
        /// Makes sure the six built-in wire labels CAT5e, A4, DMX, LV, LINE and USB exist, creating
        /// only missing ones and leaving existing entries untouched. Only A4 must also be a wire;
        /// for the other five, a product of any type with that label counts as present.
        /// </summary>
        private void CreateDefaultWireTypes()
        {
            GetDefaultWireType();

            Information.Product p = schedule.Where(x => (x.Label == "A4" && x.Type == Information.Product.ObjectType.Wire)).FirstOrDefault();
            if (p == null || p.Type != Information.Product.ObjectType.Wire)
            {
                Information.Product d = AddItem(CreateWire("A4"));
                d.Catalog = "A4";
                d.ShortDescription = "A4 wire";
                d.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.DASHED),
                    Color.FromArgb(251, 131, 250));
            }

            Information.Product DMX = schedule.Where(x => (x.Label == "DMX")).FirstOrDefault();
            if (DMX == null)
            {
                Information.Product d = AddItem(CreateWire("DMX"));
                d.Catalog = "DMX";
                d.ShortDescription = "DMX wire";
                d.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.DASHDOT),
                    Color.FromArgb(254, 191, 1));
            }

            Information.Product lv = schedule.Where(x => (x.Label == "LV")).FirstOrDefault();
            if (lv == null)
            {
                Information.Product d = AddItem(CreateWire("LV"));
                d.Catalog = "Low Voltage";
                d.ShortDescription = "Low voltage wire";
                d.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.DASHED),
                    Color.FromArgb(0, 0, 0));
            }

            Information.Product line = schedule.Where(x => (x.Label == "LINE")).FirstOrDefault();
            if (line == null)
            {
                Information.Product d = AddItem(CreateWire("LINE"));
                d.Catalog = "Line Voltage";
                d.ShortDescription = "Line voltage wire";
                d.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.SOLID),
                    Color.FromArgb(255, 0, 0));
            }

            Information.Product usb = schedule.Where(x => (x.Label == "USB")).FirstOrDefault();
            if (usb == null)
            {
                Information.Product d = AddItem(CreateWire("USB"));
                d.Catalog = "USB";
                d.ShortDescription = "USB cable";
                d.Model2D = CreateWireSymbol(new LineStyle(2, LineStyle.openGLStyles.SOLID),
                    Color.FromArgb(139, 0, 139));
            }
        }

        /// <summary>
        /// Wire symbol is a single polyline from (0,0) to (1,1) carrying the style and colour;
        /// GetWireStyle and GetWireColor read them back from the first symbol entity.
        /// </summary>
        private BlockDefinition CreateWireSymbol(LineStyle style, Color color)
        {
            Polyline p = new Polyline(1, new Vector3[] { new Vector3(0, 0, 0), new Vector3(1, 1, 0) });
            p.Style = style;
            p.Color = color;
            return new BlockDefinition(-1, new Entity[] { p });
        }

        /// <summary>
        /// Copies a chosen local file into the product's data folder in both the project and common
        /// product trees and makes it the spec sheet, clearing any URL. Returns false without
        /// changes when the file is missing, the product is null or it has no DataPath.
        /// </summary>
        public bool SetManualSpecSheet(Information.Product product, string filename, bool maintainFilename = false)
        {
            if (File.Exists(filename) && product != null && !string.IsNullOrEmpty(product.DataPath))
            {
                FileInfo info = new FileInfo(filename);
                string name = info.Name;
                // Only the common folder is checked for an existing file of the same name; on a
                // clash FindAvailableDuplicateFileName supplies another name, and both copies use
                // that name.
                if (File.Exists(Path.Combine(project.Properties.CommonProductsPath, Path.Combine(product.DataPath, name))))
                {
                    name = FileIO.FindAvailableDuplicateFileName(info);
                }

                FileIO.CopyFile(filename,
                        Path.Combine(project.Properties.ProjectProductsPath, Path.Combine(product.DataPath, name)));
                FileIO.CopyFile(filename,
                        Path.Combine(project.Properties.CommonProductsPath, Path.Combine(product.DataPath, name)));
                product.SpecSheetFile = name;
                product.SpecSheetURL = null;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Downloads the document into the project folder, then copies it to the library and
        /// records the choice. Any failure, or a missing download, clears the spec sheet. Paths are
        /// joined with Path.Combine.
        /// </summary>
        public bool SetLinkedSpecSheet(Information.Product product, ProductWebDocument file)
        {
            try
            {
                // An empty URL returns false without touching the product's current spec sheet
                // fields.
                if (!string.IsNullOrEmpty(file.URL))
                {
                    // The download goes straight into the project products folder under the
                    // product's DataPath.
                    string targetLocation = Path.Combine(project.Properties.ProjectProductsPath, Path.Combine(product.DataPath, file.Filename));

                    WebConnect.DownloadFileFromUrl(file.URL, targetLocation);
                    if (File.Exists(targetLocation))
                    {
                        FileIO.CopyFile(targetLocation, Path.Combine(project.Properties.CommonProductsPath, Path.Combine(product.DataPath, file.Filename)));
                        product.SpecSheetFile = file.Filename;
                        product.SpecSheetURL = file.URL;

                        // Logging the choice lets AddNewScheduleItem pick the same document for
                        // later copies of this catalog.
                        if (pdfSelectionLog != null)
                        {
                            pdfSelectionLog.SaveSelection(product.Catalog, file);
                        }

                        return true;
                    }
                    else
                    {
                        product.SpecSheetFile = string.Empty;
                        product.SpecSheetURL = null;
                    }
                }
                return false;
            }
            catch
            {
                // A null product reaches this handler when the URL is set, because reading its
                // DataPath throws; the check keeps the handler from throwing again.
                if (product != null)
                {
                    product.SpecSheetFile = string.Empty;
                    product.SpecSheetURL = null;
                }
                return false;
            }
        }

        /// <summary>
        /// True as soon as one control lacks a selected spec sheet; luminaires and wires are not
        /// checked.
        /// </summary>
        public bool ProductsHaveUnselectedCutSheets()
        {
            foreach (Information.Product p in schedule)
            {
                if (p.Type == Information.Product.ObjectType.Control)
                {
                    if (!ProductHasSpecSheetSelected(p))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Products without a data folder count as selected; otherwise the spec sheet name must be
        /// set and the file must exist in the project products folder. A null product returns
        /// false.
        /// </summary>
        public bool ProductHasSpecSheetSelected(Information.Product product)
        {
            if (product != null && string.IsNullOrEmpty(product.DataPath))
            {
                return true;
            }
            if (product != null && !string.IsNullOrEmpty(product.DataPath) && !string.IsNullOrEmpty(product.SpecSheetFile))
            {
                if (File.Exists(Path.Combine(project.Properties.ProjectProductsPath, Path.Combine(product.DataPath, product.SpecSheetFile))))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Assumes the first plan entity is a Polyline, as CreateWireSymbol makes; another entity
        /// type there throws an InvalidCastException. A missing wire or plan model gives a default
        /// LineStyle.
        /// </summary>
        public LineStyle GetWireStyle(int wireTypeID)
        {
            Information.Product wire = GetProduct(wireTypeID);
            if (wire != null && wire.Model2D != null)
            {
                return ((Polyline)wire.Model2D.Symbol[0]).Style;
            }
            return new LineStyle();
        }
        /// <summary>
        /// Falls back to black when the wire, its plan model, its symbol or the first entity is
        /// missing.
        /// </summary>
        public Color GetWireColor(int wireTypeID)
        {
            Information.Product wire = GetProduct(wireTypeID);
            if (wire != null && wire.Model2D != null && wire.Model2D.Symbol != null && wire.Model2D.Symbol[0] != null)
            {
                return wire.Model2D.Symbol[0].Color;
            }
            return Color.Black;
        }

        /// <summary>
        /// Appends a fixed set of example controls, a luminaire and two wires through AddItem,
        /// without checking for labels already in the schedule such as the default CAT5e and LV
        /// wires.
        /// </summary>
        public void CreateSampleProducts()
        {
            Information.Product exProd = AddItem(CreateControl("LC1"));
            exProd.Catalog = "nCM PDT 9";
            exProd.ShortDescription = "Occupancy Sensor";

            Information.Product exProd2 = AddItem(CreateLuminaire("RT5"));
            exProd2.Catalog = "RT5 2T5HO";
            exProd2.ShortDescription = "RT5 nLight Enabled";

            Information.Product exProd3 = AddItem(CreateControl("nPOD"));
            exProd3.Catalog = "nPOD GFX";
            exProd3.ShortDescription = "Programmable control panel with 4.7 inch touch screen interface";

            Information.Product exProd4 = AddItem(CreateControl("nPP16"));
            exProd4.Catalog = "nPP16";
            exProd4.ShortDescription = "nLight Power Pack";

            Information.Product exProd5 = AddItem(CreateWire("CAT5e"));
            exProd5.Catalog = "CAT5e";
            exProd5.ShortDescription = "pre terminated CAT5e cable";

            Information.Product exProd6 = AddItem(CreateWire("LV"));
            exProd6.Catalog = "24V Two Wire";
            exProd6.ShortDescription = "AWG18 24v wire";

        }

        /// <summary>
        /// A product counts as a network control when its connectivity allows more than one child;
        /// products without connectivity properties return false.
        /// </summary>
        public bool IsNetworkControl(int id)
        {
            Information.Product p = schedule.Where(x => (x.ID == id)).FirstOrDefault();
            if(p!=null)
            {
                ConnectivityProperties cp = p.GetProperty<ConnectivityProperties>();
                if (cp != null)
                {
                    if(cp.MaxChildren > 1)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Sorts the layers of an imported sensor drawing: coverage layers become pattern masks,
        /// bracketless coverage and sound-wave layers become label sets, and the rest is cleaned up
        /// and kept as the plan symbol unless PatternsOnly is set. The entity manager is changed in
        /// place.
        /// </summary>
        private bool SensorFromCAD(
            BaseDesigner.EntityManager.EntityManager entManager,
            Information.Product thisProduct,
            bool PatternsOnly)
        {
            if (thisProduct == null) return false;

            string aLayerName = null;
            int mask = 0;
            bool detected = false;
            Dictionary<int, Entity[]> patterns = new Dictionary<int, Entity[]>();
            Dictionary<int, Entity[]> labels = new Dictionary<int, Entity[]>();

            List<Layer> layersToScan = new List<Layer>();

            // Only the direct children of top-level layers are sorted by name here.
            foreach (Layer l in entManager.Layers.GetLayers)
            {
                if (l.HasChildren)
                {
                    foreach (Layer child in l.GetChildren)
                    {
                        layersToScan.Add(child);
                    }
                }
            }

            BlockDefinition result = new BlockDefinition(-1);
            Dictionary<string, BlockAttribute> atters = new Dictionary<string, BlockAttribute>();
            for (int i = 0; i < layersToScan.Count; i++)
            {
                // Each layer starts unclaimed; the checks below run in order, and the first that
                // matches clears detected so later checks skip the layer.
                mask = 0;
                detected = true;
                aLayerName = layersToScan[i].Name;
                aLayerName = aLayerName.ToUpper();

                // Tested before the general COVERAGE check because "COVERAGE OUTLINE" also
                // contains "COVERAGE"; its entities become pattern 0, and Add throws if key 0 is
                // already taken.
                if (aLayerName.IndexOf("COVERAGE OUTLINE") >= 0)
                {
                    detected = false;
                    Entity[] anAEs = entManager.RemoveLayer(layersToScan[i].ID);
                    patterns.Add(0, anAEs);
                }

                // A COVERAGE layer with a number in brackets becomes the pattern with that mask;
                // for "SENSOR COVERAGE [3]" the text between '[' and ']' is "3", giving mask 3. A
                // '[' in the first position is not accepted because x must be above 0.
                if (detected && aLayerName.IndexOf("COVERAGE") >= 0)
                {
                    detected = false;
                    int x = aLayerName.IndexOf("[");
                    int y = aLayerName.IndexOf("]");
                    if (x > 0 && y > x)
                    {
                        aLayerName = aLayerName.Substring(x + 1, y - x - 1);
                        // Non-numeric bracket text makes Convert.ToInt32 throw, and a repeated
                        // mask makes Add throw; Model2DFromCAD and LoadSensorPatternToProduct
                        // catch these and report an error.
                        mask = Convert.ToInt32(aLayerName);
                        patterns.Add(mask, entManager.RemoveLayer(layersToScan[i].ID));
                    }
                    else
                    {
                        // A COVERAGE layer without brackets is removed and its entities become
                        // label set 0; a later such layer replaces an earlier one, and an empty
                        // layer leaves the set as it was.
                        Entity[] anAEs = entManager.RemoveLayer(layersToScan[i].ID);
                        if (anAEs != null && anAEs.Length > 0)
                        {
                            labels[0] = anAEs;
                        }
                    }
                    
                }

                // Sound wave entities become label set 1 under the same last-one-wins rule.
                if (detected && aLayerName.IndexOf("SOUND WAVES") >= 0)
                {
                    Entity[] anAEs = entManager.RemoveLayer(layersToScan[i].ID);
                    if (anAEs != null && anAEs.Length > 0)
                    {
                        labels[1] = anAEs;
                    }

                    detected = false;
                }

                if (detected)
                {
                    // On label layers only Text entities are removed; the layer and its other
                    // entities stay in the symbol.
                    if (aLayerName.IndexOf("LABEL") >= 0)
                    {
                        detected = false;
                        Entity[] allEnts = entManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                        foreach (Entity ent in allEnts)
                        {
                            if (ent is Text)
                            {
                                Text t = ent as Text;
                                if (t != null)
                                {
                                    entManager.RemoveEntity(t.ID);
                                }
                            }
                        }
                    }

                    if (detected)
                    {
                        // Stylable entities on sensor layers get a solid style at
                        // Model2DLineWeight.
                        if (aLayerName.IndexOf("SSI SENSOR") >= 0)
                        {
                            detected = false;
                            Entity[] allEnts = entManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                            foreach (Entity ent in allEnts)
                            {
                                if (ent is ILineStylable)
                                {
                                    ((ILineStylable)ent).Style = new LineStyle(Model2DLineWeight, LineStyle.openGLStyles.SOLID);
                                }
                            }
                        }
                    }
                    
                    // On any other layer, Text entities with no content are removed and everything
                    // else is kept.
                    if (detected)
                    {
                        Entity[] allEnts = entManager.GetEntitiesByLayer(layersToScan[i].ID, false);

                        foreach (Entity ent in allEnts)
                        {
                            if (ent is Text)
                            {
                                Text t = ent as Text;
                                if (t.Content == null || t.Content.Length == 0)
                                {
                                    entManager.RemoveEntity(t.ID);
                                }
                            }
                        }
                    }

                }
            }

            //remove background entities
            var arcs = entManager.GetAllType<Arc>();
            // Background clean-up runs only when the drawing has at least one arc; it then removes
            // background polylines with more than 100 vertices and an average segment length below
            // 0.015.
            if (arcs != null && arcs.Count > 0)
            {
                foreach (Entity p in entManager.BackgroundEntities)
                {
                    if (p is Polyline py)
                    {
                        if (py.Vertices.Length > 100)
                        {
                            if (py.AverageSegmentLength() < 0.015)
                            {
                                entManager.RemoveEntity(py.ID);
                            }
                        }
                    }
                }
            }

            // With PatternsOnly the plan symbol and layers are left alone, so only the occupancy
            // patterns and labels change.
            if (!PatternsOnly)
            {
                // Model2D becomes a new block whose symbol is every entity still left after the
                // removals above.
                thisProduct.Model2D = result;
                thisProduct.Model2D.Symbol = entManager.GetAllEntities();
                thisProduct.Model2DLayers = entManager.Layers;
            }

            // Runs in both modes; empty dictionaries are passed when no matching layers were
            // found.
            thisProduct.SetOccupancySensorProperties(patterns, labels);

            return true;
        }

        /// <summary>
        /// Imports a plan drawing and picks a converter from child layer names; returns false for a
        /// null product, a missing file, an empty drawing or a converter exception.
        /// </summary>
        private bool Model2DFromCAD(string cadFilename, Information.Product thisProduct)
        {
            //import the cadfile
            double importScaleFactor = 1;

            if (thisProduct == null) return false;
            if (!File.Exists(cadFilename)) return false;

            BaseDesigner.EntityManager.EntityManager importManager = new BaseDesigner.EntityManager.EntityManager();
            // Only the conversion step sits inside the try below, so exceptions thrown by the
            // import itself reach the caller.
            importManager = ModelFromCAD(cadFilename, importScaleFactor);
            if (importManager.GetAllEntities().Count() == 0)
            {
                return false;
            }

            bool isSensor = false;
            bool isLuminaire = false;

            // Any child layer name containing SSI or XPA, ignoring case, marks a sensor, and
            // LUMINAIRE marks a luminaire; when both appear the sensor path wins.
            foreach (Layer l in importManager.Layers.GetLayers)
            {
                if (l.HasChildren)
                {
                    foreach (Layer child in l.GetChildren)
                    {
                        string aLayerName = child.Name.ToUpper();
                        var firstPos = aLayerName.IndexOf("SSI");
                        var firstPos2 = aLayerName.IndexOf("XPA");
                        var secondPos = aLayerName.IndexOf("LUMINAIRE");

                        if (firstPos >= 0) { isSensor = true; }
                        if (firstPos2 >= 0) { isSensor = true; }
                        if (secondPos >= 0) { isLuminaire = true; }
                    }
                }
            }

            try
            {
                if (isSensor)
                {
                    SensorFromCAD(importManager, thisProduct, false);
                }
                else if (isLuminaire)
                {
                    LuminaireFromCAD(importManager, thisProduct);
                }
                else
                {
                    // Drawings with neither mark go through the generic converter.
                    ProductFromCAD(importManager, thisProduct);
                }
            }
            catch (Exception e)
            {
                // Conversion errors are shown through the project's UI and reported as false.
                project.UI.HandleError("Cannot create product.", e, "Model2DFromCAD");
                return false;
            }
            return true;
        }
        /// <summary>
        /// Replaces only the occupancy patterns and labels of a product from a sensor drawing,
        /// keeping its plan symbol; unlike Model2DFromCAD the import is also inside the try, so any
        /// exception returns false.
        /// </summary>
        public bool LoadSensorPatternToProduct(string cadFilename, Information.Product thisProduct)
        {
            try
            {
                //import the cadfile
                double importScaleFactor = 1;

                if (thisProduct == null) return false;
                if (!File.Exists(cadFilename)) return false;

                BaseDesigner.EntityManager.EntityManager importManager = new BaseDesigner.EntityManager.EntityManager();
                importManager = ModelFromCAD(cadFilename, importScaleFactor);
                if (importManager.GetAllEntities().Count() == 0)
                {
                    return false;
                }

                SensorFromCAD(importManager, thisProduct, true);

                return true;
            }
            catch (Exception e)
            {
                project.UI.HandleError("Cannot create product.", e, "Model2DFromCAD");
                return false;
            }
        }

        /// <summary>
        /// Imports a riser drawing: text on {ATT} layers becomes named block attributes,
        /// BOUNDINGBOX layers are dropped, and everything left becomes the riser symbol. Returns
        /// false without changing the product for a null product, a missing file or an empty
        /// drawing.
        /// </summary>
        private bool ModelRiserFromCAD(string cadFilename, Information.Product thisProduct)
        {
            double importScaleFactor = 1;

            if (thisProduct == null) return false;
            if (!File.Exists(cadFilename)) return false;

            BaseDesigner.EntityManager.EntityManager importManager = new BaseDesigner.EntityManager.EntityManager();
            importManager = ModelFromCAD(cadFilename, importScaleFactor);
            if (importManager.GetAllEntities().Count() == 0)
            {
                return false;
            }

            string aLayerName = null;

            List<Layer> layersToScan = new List<Layer>();

            // Only direct children of top-level layers whose names contain {ATT} or BOUNDINGBOX,
            // ignoring case, are examined; other layers stay in the symbol untouched.
            foreach (Layer l in importManager.Layers.GetLayers)
            {
                if (l.HasChildren)
                {
                    foreach (Layer child in l.GetChildren)
                    {
                        aLayerName = child.Name;
                        aLayerName = aLayerName.ToUpper();
                        var pos = aLayerName.IndexOf("{ATT}");
                        var pos2 = aLayerName.IndexOf("BOUNDINGBOX");

                        if (pos >= 0 || pos2 >= 0)
                        {
                            layersToScan.Add(child);
                        }
                    }
                }
            }

            BlockDefinition result = new BlockDefinition(-1);
            Dictionary<string, BlockAttribute> atters = new Dictionary<string, BlockAttribute>();
            for (int i = 0; i < layersToScan.Count; i++)
            {
                int attGet = 0;

                aLayerName = layersToScan[i].Name;
                aLayerName = aLayerName.ToUpper();
                if (attGet == 0)
                {
                    // The attribute name is the upper-cased text after the first '}', trimmed; a
                    // layer named "{att} Circuit" gives "CIRCUIT".
                    if (aLayerName.IndexOf("{ATT}") >= 0)
                    {
                        int Y = aLayerName.IndexOf("}");
                        aLayerName = aLayerName.Substring(Y + 1, aLayerName.Length - (Y + 1));
                        aLayerName = aLayerName.Trim();
                        Entity[] AEs = importManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                        bool takeAveragePos = false;
                        foreach (Entity e in AEs)
                        {
                            if (e is Text)
                            {
                                Text t = e as Text;
                                if (t != null)
                                {
                                    // Each attribute keeps the text's position, alignment and
                                    // orientation but gets a text height of 0.125 whatever the
                                    // source height.
                                    BlockAttribute updateAtt = new BlockAttribute(aLayerName, t.Content, 0.125f, t.Basepoint);
                                    updateAtt.HorizontalAlignment = t.HorizontalAlignment;
                                    updateAtt.VerticalAlignment = t.VerticalAlignment;
                                    updateAtt.TextHeight = 0.125f;
                                    updateAtt.Orientation = t.Orientation;
                                    // Only the first Text entity on the layer sets the attribute
                                    // value, yet every Text entity on it is removed. Add throws if
                                    // two {ATT} layers give the same name, and nothing in this
                                    // method catches that.
                                    if (!takeAveragePos)
                                    {
                                        atters.Add(aLayerName, updateAtt);
                                    }
                                    takeAveragePos = true;
                                    importManager.RemoveEntity(t.ID);
                                }
                            }
                        }

                    }
                    else if (aLayerName.IndexOf("BOUNDINGBOX") >= 0)
                    {
                        // Bounding box layers are removed with their entities so they do not
                        // become part of the symbol.
                        importManager.RemoveLayer(layersToScan[i].ID);
                    }
                }
            }
            // RiserModel is replaced with a new block holding the attributes and the remaining
            // entities, and the imported layers are kept alongside.
            result.Attributes = atters;
            thisProduct.RiserModel = result;
            thisProduct.RiserModel.Symbol = importManager.GetAllEntities();
            thisProduct.ModelRiserLayers = importManager.Layers;

            return true;
        }

        /// <summary>
        /// Keeps child layers whose name contains LUMINAIRE, ignoring case, or is exactly "0", and
        /// removes every other child layer with its entities before storing what remains as the
        /// plan symbol.
        /// </summary>
        private bool LuminaireFromCAD(BaseDesigner.EntityManager.EntityManager entManager, Information.Product thisProduct)
        {
            if (thisProduct == null) return false;

            List<Layer> layersToScan = new List<Layer>();

            foreach (Layer l in entManager.Layers.GetLayers)
            {
                if (l.HasChildren)
                {
                    foreach (Layer child in l.GetChildren)
                    {
                        layersToScan.Add(child);
                    }
                }
            }

            BlockDefinition result = new BlockDefinition(-1);

            for (int i = 0; i < layersToScan.Count; i++)
            {
                if (layersToScan[i].Name.ToUpper().IndexOf("LUMINAIRE") >= 0)
                {
                    Entity[] AEs = entManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                }
                else if (layersToScan[i].Name == "0")
                {
                    Entity[] AEs = entManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                }
                else
                {
                    entManager.RemoveLayer(layersToScan[i].ID);
                }
            }

            thisProduct.Model2D = result;
            thisProduct.Model2D.Symbol = entManager.GetAllEntities();
            thisProduct.Model2DLayers = entManager.Layers;
            return true;
        }

        /// <summary>
        /// Generic plan converter: child layers are kept except those whose names contain
        /// CUTTINGPOLYGON, and the presence of such a layer also triggers a scale-down of the whole
        /// drawing.
        /// </summary>
        private bool ProductFromCAD(BaseDesigner.EntityManager.EntityManager entManager, Information.Product thisProduct)
        {
            if (thisProduct == null) return false;
            bool needScaled = false;

            List<Layer> layersToScan = new List<Layer>();

            foreach (Layer l in entManager.Layers.GetLayers)
            {
                if (l.HasChildren)
                {
                    foreach (Layer child in l.GetChildren)
                    {
                        layersToScan.Add(child);
                    }
                }
            }

            BlockDefinition result = new BlockDefinition(-1);

            for (int i = 0; i < layersToScan.Count; i++)
            {
                if (layersToScan[i].Name.ToUpper().IndexOf("CUTTINGPOLYGON") >= 0)
                {
                    needScaled = true;
                    entManager.RemoveLayer(layersToScan[i].ID);
                }
                else
                {
                    entManager.GetEntitiesByLayer(layersToScan[i].ID, false);
                }
            }

            if (needScaled)
            {
                // Every remaining entity is scaled by 1/12 about the origin, so a feature 24 units
                // wide ends up 2 units wide. Drawings without a CUTTINGPOLYGON layer keep their
                // imported size.
                double scaleFactor = (1.0 / 12.0);
                Vector3 midPoint = new Vector3(0, 0, 0);
                foreach (var e in entManager.GetAllEntities())
                {
                    e.Scale(midPoint, scaleFactor, scaleFactor);
                }
            }
            
            thisProduct.Model2D = result;
            thisProduct.Model2D.Symbol = entManager.GetAllEntities();
            thisProduct.Model2DLayers = entManager.Layers;
            return true;
        }

        /// <summary>
        /// Builds a Products element holding each product's own XML in schedule order.
        /// </summary>
        private XElement CreateXML()
        {
            XElement el = new XElement("Products",
                from product in schedule
                select product.CreateXML());

            return el;
        }

        /// <summary>
        /// Registered in MetaInfoVersion1 as the after-deserialize callback. The ID manager is
        /// rebuilt first, from the loaded IDs, because CreateDefaultWireTypes needs it to hand out
        /// IDs for any missing wires.
        /// </summary>
        private void OnDeserialized()
        {
            IdentityManager = new IDManager(GetHighestID());
            CreateDefaultWireTypes();

            // The loop runs after the default wires are added, so newly added wire entries go
            // through it too.
            foreach (Information.Product p in GetSchedule(null))
            {
                if (p.Type == Information.Product.ObjectType.Luminaire)
                {
                    // Luminaires loaded without connectivity properties get them with the values
                    // 1, false and true.
                    if (p.GetProperty<ConnectivityProperties>() == null)
                    {
                        //Old luminaires... can/did cause problems..
                        p.SetConnectivityProperties(1,false, true);
                    }
                }

                ConnectivityProperties propC = p.GetProperty<ConnectivityProperties>();
                if (propC != null)
                {
                    // Connectivity loaded without wire connection rules gets the advanced
                    // connection properties filled in.
                    if(propC.WireConnectionRules == null)
                    {
                        // Newly added (AutomateWireTypeMapping feature)
                        DetermineConnectivityProperties.SetAdvConnectionProperties(p);
                    }
                }
            }
        }

        /// <summary>
        /// Schedule format version that Save passes to DefineProductMetaInfo.
        /// </summary>
        public static int CurrentVersion = 1;
        #region RuntimeModel

        /// <summary>
        /// Set's metadata for proper serialization of v1 product file
        /// </summary>
        /// <param name="model">Existing model or null for default model</param>
        /// <param name="ScheduleVersion">Schedule version. Currently 1</param>
        /// <returns></returns>
        public static RuntimeTypeModel DefineProductMetaInfo(RuntimeTypeModel model, int ScheduleVersion)
        {
            // A null model means protobuf-net's shared default model, so the registrations below
            // then apply to every serialization in the process that uses that model.
            if (model == null) model = RuntimeTypeModel.Default;
            model = MetaInfoVersion1(model);

            return model;
        }
        public static RuntimeTypeModel MetaInfoVersion1(RuntimeTypeModel model)
        {
            // The whole registration is skipped once Product is defined, so repeated calls, such
            // as one per Save, register the types only once.
            if (!model.IsDefined(typeof(Information.Product)))
            {
                // Passing false turns off protobuf-net's default member handling, so only the
                // members listed here are written and read.
                MetaType meta_ProductManager = model.Add(typeof(ProductManager), false);
                //Main/Schedule
                meta_ProductManager.Add(1, "schedule");
                // The fourth callback slot is after-deserialize, which makes OnDeserialized run
                // once the schedule and panel manager are filled.
                meta_ProductManager.SetCallbacks(null, null, null,
                    "OnDeserialized");
                meta_ProductManager.Add(2, "PanelMgr");

                // These numbers are the stored field tags: changing or reusing one makes files
                // saved earlier read wrongly, and new members need unused numbers. The order of
                // the Add calls does not matter, only the numbers.
                MetaType meta_IXRARIX_Schedule_Product = model.Add(typeof(Information.Product), false);
                meta_IXRARIX_Schedule_Product.Add(1, "ID");
                meta_IXRARIX_Schedule_Product.Add(2, "ProductID");
                meta_IXRARIX_Schedule_Product.Add(3, "Catalog");
                meta_IXRARIX_Schedule_Product.Add(26, "Label");
                meta_IXRARIX_Schedule_Product.Add(27, "Type");
                meta_IXRARIX_Schedule_Product.Add(4, "Manufacturer");
                meta_IXRARIX_Schedule_Product.Add(5, "Series");
                meta_IXRARIX_Schedule_Product.Add(6, "SeriesID");
                meta_IXRARIX_Schedule_Product.Add(7, "ShortDescription");
                meta_IXRARIX_Schedule_Product.Add(8, "LongDescription");
                meta_IXRARIX_Schedule_Product.Add(9, "DataPath");
                meta_IXRARIX_Schedule_Product.Add(10, "Modified");
                meta_IXRARIX_Schedule_Product.Add(11, "AdditionalAttributes");
                meta_IXRARIX_Schedule_Product.Add(12, "ProductPageURL");
                meta_IXRARIX_Schedule_Product.Add(13, "Model2D");
                meta_IXRARIX_Schedule_Product.Add(14, "Model2DFile");
                meta_IXRARIX_Schedule_Product.Add(15, "Model3D");
                meta_IXRARIX_Schedule_Product.Add(16, "Model3DFile");
                meta_IXRARIX_Schedule_Product.Add(17, "RiserModel");
                meta_IXRARIX_Schedule_Product.Add(18, "RiserModelFile");
                meta_IXRARIX_Schedule_Product.Add(19, "RevitModelFile");
                meta_IXRARIX_Schedule_Product.Add(20, "Image");
                meta_IXRARIX_Schedule_Product.Add(21, "ImageFile");
                meta_IXRARIX_Schedule_Product.Add(22, "Model2DLayers");
                meta_IXRARIX_Schedule_Product.Add(23, "Model3DLayers");
                meta_IXRARIX_Schedule_Product.Add(24, "ModelRiserLayers");
                meta_IXRARIX_Schedule_Product.Add(25, "Properties");
                meta_IXRARIX_Schedule_Product.Add(28, "IsEmergency");
                meta_IXRARIX_Schedule_Product.Add(29, "UseWipeoutPlan");
                meta_IXRARIX_Schedule_Product.Add(30, "Category");
                meta_IXRARIX_Schedule_Product.Add(31, "SpecSheetFile");
                meta_IXRARIX_Schedule_Product.Add(32, "LinkedSpecSheetFiles");
                meta_IXRARIX_Schedule_Product.Add(33, "SpecSheetURL");

                MetaType meta_IXRARIX_Project_Product_Properties =  model.Add(typeof(DeviceProperties), false);
                meta_IXRARIX_Project_Product_Properties.Add(1, "Name");
                meta_IXRARIX_Project_Product_Properties.Add(2, "PropertyType");

                MetaType meta_IXRARIX_Project_ProductWebDocument = model.Add(typeof(ProductWebDocument), false);
                meta_IXRARIX_Project_ProductWebDocument.Add(1, "ID");
                meta_IXRARIX_Project_ProductWebDocument.Add(2, "Filename");
                meta_IXRARIX_Project_ProductWebDocument.Add(3, "URL");

                // Subtype tags 100 to 104 let the Properties list keep each concrete property
                // type; they must stay distinct from the base members' tags 1 and 2.
                meta_IXRARIX_Project_Product_Properties.AddSubType(100, typeof(LuminaireProperties));
                meta_IXRARIX_Project_Product_Properties.AddSubType(101, typeof(ConnectivityProperties));
                meta_IXRARIX_Project_Product_Properties.AddSubType(102, typeof(OccupancySensorProperties));
                meta_IXRARIX_Project_Product_Properties.AddSubType(103, typeof(RelayProperties));
                meta_IXRARIX_Project_Product_Properties.AddSubType(104, typeof(PanelProperties));
                

                MetaType meta_IXRARIX_Project_LuminaireProperties = model.Add(typeof(LuminaireProperties), false);
                meta_IXRARIX_Project_LuminaireProperties.Add(1, "LLF");
                meta_IXRARIX_Project_LuminaireProperties.Add(2, "VisualID");
                meta_IXRARIX_Project_LuminaireProperties.Add(3, "PhotoFileBase64");
                meta_IXRARIX_Project_LuminaireProperties.Add(4, "HasPole");
                meta_IXRARIX_Project_LuminaireProperties.Add(5, "IsParent");
                meta_IXRARIX_Project_LuminaireProperties.Add(6, "ParentProductID");
                meta_IXRARIX_Project_LuminaireProperties.Add(7, "VisualProductGUID");
                meta_IXRARIX_Project_LuminaireProperties.Add(8, "IsVisualSensor");

                MetaType meta_IXRARIX_Project_ConnectivityProperties = model.Add(typeof(ConnectivityProperties), false);
                meta_IXRARIX_Project_ConnectivityProperties.Add(1, "MaxChildren");
                meta_IXRARIX_Project_ConnectivityProperties.Add(2, "IsNetworkLevel");
                meta_IXRARIX_Project_ConnectivityProperties.Add(3, "IsnLight");
                meta_IXRARIX_Project_ConnectivityProperties.Add(4, "IsnLightAir");

                meta_IXRARIX_Project_ConnectivityProperties.Add(5, "WireConnectionRules");

                MetaType meta_IXRARIX_Project_WireConnectionRule = model.Add(typeof(WireConnectionRule), false);
                meta_IXRARIX_Project_WireConnectionRule.Add(1, "Count");

                MetaType meta_IXRARIX_Project_OccupancySensorProperties = model.Add(typeof(OccupancySensorProperties), false);
                meta_IXRARIX_Project_OccupancySensorProperties.Add(1, "RingSymbols");
                meta_IXRARIX_Project_OccupancySensorProperties.Add(2, "FieldOfViewSymbols");


                // Relay and panel properties are registered with no members of their own, so only
                // the inherited Name and PropertyType are stored for them.
                MetaType meta_IXRARIX_Project_RelayProperties = model.Add(typeof(RelayProperties), false);
                MetaType meta_IXRARIX_Project_PanelProperties = model.Add(typeof(PanelProperties), false);
                // The panel manager stores only its lookup member.
                MetaType meta_IXRARIX_Project_PanelManager = model.Add(typeof(PanelManager), false);
                meta_IXRARIX_Project_PanelManager.Add(1, "lookup");
                MetaType meta_IXRARIX_Project_PanelInfo = model.Add(typeof(Information.PanelScheduleInfo), false);
                meta_IXRARIX_Project_PanelInfo.Add(1, "Catalog");
                meta_IXRARIX_Project_PanelInfo.Add(2, "MaxSize");
                meta_IXRARIX_Project_PanelInfo.Add(3, "Column1");
                meta_IXRARIX_Project_PanelInfo.Add(4, "Column2");
                meta_IXRARIX_Project_PanelInfo.Add(5, "_RelayGroups");
                meta_IXRARIX_Project_PanelInfo.Add(6, "Columns");
                meta_IXRARIX_Project_PanelInfo.Add(7, "Location");
                meta_IXRARIX_Project_PanelInfo.Add(8, "SupplyCircuit");
                meta_IXRARIX_Project_PanelInfo.Add(9, "Comments");
                meta_IXRARIX_Project_PanelInfo.Add(10, "Enclosure");
                meta_IXRARIX_Project_PanelInfo.Add(11, "Voltage");
                meta_IXRARIX_Project_PanelInfo.Add(12, "Mounting");

                MetaType meta_RelayGroup = model.Add(typeof(Information.PanelScheduleInfo.RelayGroup), false);
                meta_RelayGroup.Add(1, "ID");
                meta_RelayGroup.Add(2, "Size");
                meta_RelayGroup.Add(3, "Channels");
                meta_RelayGroup.Add(4, "Catalog");
                meta_RelayGroup.Add(5, "Rows");
                meta_RelayGroup.Add(6, "MaxVA");

                MetaType meta_RelayRow = model.Add(typeof(Information.PanelScheduleInfo.RelayRow), false);
                meta_RelayRow.Add(1, "RowNumber");
                meta_RelayRow.Add(2, "Load");
                meta_RelayRow.Add(3, "Zone");
                meta_RelayRow.Add(4, "Line");
                meta_RelayRow.Add(5, "Feed");
                meta_RelayRow.Add(6, "Emergency");
                meta_RelayRow.Add(7, "Voltage");
                meta_RelayRow.Add(9, "Catalog");
                meta_RelayRow.Add(10, "PoleRows");
                meta_RelayRow.Add(11, "poles");
                meta_RelayRow.Add(12, "ChannelAddress");
                meta_RelayRow.Add(13, "VAEstimated");
                meta_RelayRow.Add(14, "VAMax");
                meta_RelayRow.Add(15, "Phase");

                MetaType meta_RelayColumn = model.Add(typeof(Information.PanelScheduleInfo.RelayColumn), false);
                meta_RelayColumn.Add(1, "Size");
                meta_RelayColumn.Add(2, "Name");
                meta_RelayColumn.Add(3, "Numbering");
                meta_RelayColumn.Add(4, "Rows");

                // Schedule settings have their own check, so they are added only if no other code
                // registered them first.
                if (!model.IsDefined(typeof(ScheduleSettings)))
                {
                    MetaType meta_IXRARIX_Project_Schedule = model.Add(typeof(ScheduleSettings), false);
                    meta_IXRARIX_Project_Schedule.Add(1, "Grouping");
                    meta_IXRARIX_Project_Schedule.Add(2, "IncludedDesigns");
                    meta_IXRARIX_Project_Schedule.Add(3, "IncludeControls");
                    meta_IXRARIX_Project_Schedule.Add(4, "IncludeLuminaires");
                    meta_IXRARIX_Project_Schedule.Add(5, "IncludeWires");
                }
            }
            return model;
        }
        #endregion

        /// <summary>
        /// Writes the spec sheet choice log when one exists; nothing is saved otherwise.
        /// </summary>
        public void SavePDFLog()
        {
            if (pdfSelectionLog != null)
            {
                pdfSelectionLog.Save();
            }
        }

        /// <summary>
        /// Writes the manager to products.bin inside a "products" subfolder of location, which is
        /// joined by concatenation and so should end with a separator. Serializer exceptions reach
        /// the caller; otherwise the result is true.
        /// </summary>
        public bool Save(string location)
        {
            location += "products\\";
            if (!Directory.Exists(location))
            {
                Directory.CreateDirectory(location);
            }
            ProtobufHelper<ProductManager>.SerializeToFile(location + "products.bin", this, DefineProductMetaInfo(null, CurrentVersion));
            return true;
        }

        public bool Open(string fileLocation)
        {
            return false;
        }

        /// <summary>
        /// Controls whose connectivity allows more than one child, gateways first. Each gateway is
        /// inserted at the front, so gateways come out in reverse schedule order: schedule order
        /// G1, N1, G2 gives G2, G1, N1.
        /// </summary>
        public List<Information.Product> GetProductsSupportMultipleChildren()
        {
            List<Information.Product> result = new List<Information.Product>();
            foreach (Information.Product p in GetSchedule(Information.Product.ObjectType.Control))
            {
                ConnectivityProperties cp = p.GetProperty<ConnectivityProperties>();
                if (cp != null)
                {
                    if (cp.MaxChildren > 1)
                    {
                        if (p.IsGateway())
                        {
                            result.Insert(0, p);
                        }
                        else
                        {
                            result.Add(p);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Controls flagged as network level in their connectivity properties, in schedule order.
        /// </summary>
        public List<Information.Product> GetProductsNetworkLevel()
        {
            List<Information.Product> result = new List<Information.Product>();
            foreach (Information.Product p in GetSchedule(Information.Product.ObjectType.Control))
            {
                ConnectivityProperties cp = p.GetProperty<ConnectivityProperties>();
                if (cp != null)
                {
                    if (cp.IsNetworkLevel)
                    {
                        result.Add(p);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Counts for one drawing by counting the whole design that holds it; returns null when
        /// GetDrawing finds nothing for that ID.
        /// </summary>
        public List<Information.ProductCount> GetProjectQuantities(
            int DrawingID,
            bool Controls,
            bool Luminaires,
            bool Wires,
            bool includeZeros = true)
        {
            BaseDesigner.BaseDesigner d = project.GetDrawing(DrawingID);
            if (d != null)
            {
                return GetProjectQuantities(new Design[] { d.design },
                    Controls,
                    Luminaires,
                    Wires,
                    includeZeros);
            }
            return null;
        }

        /// <param name="designs"></param>
        /// <param name="Controls"></param>
        /// <param name="Luminaires"></param>
        /// <param name="Wires"></param>
        /// <param name="includeZeros">Include Products with no instances</param>
        /// <returns></returns>
        public List<Information.ProductCount> GetProjectQuantities(
            IList<Design> designs,
            bool Controls,
            bool Luminaires,
            bool Wires,
            bool includeZeros = true)
        {
            // A null design list means every design in the project.
            if (designs == null)
            {
                return GetDesignQuantities(project.Designs, Controls, Luminaires, Wires, includeZeros);
            }
            else
            {
                return GetDesignQuantities(designs, Controls, Luminaires, Wires, includeZeros);
            }
        }

        /// <summary>
        /// Design Quantities given settings, will attempt to sort them
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        public List<Information.ProductCount> GetProjectQuantities(ScheduleSettings settings, bool includeZeros = true)
        {
            // Builds counts from schedule settings; a null IncludedDesigns means all designs, and
            // listed IDs that match no design are skipped.
            List<Design> searchD = new List<Design>();

            if (settings.IncludedDesigns == null)
            {
                searchD = project.Designs;
            }
            else
            {
                foreach (int id in settings.IncludedDesigns)
                {
                    Design d = project.Designs.Where(x => (x.DesignID == id)).FirstOrDefault();
                    if (d != null)
                    {
                        searchD.Add(d);
                    }
                }
            }

            // By design, each design is counted and sorted on its own and the lists are joined, so
            // a product used in two designs appears twice; otherwise one combined list is sorted
            // once.
            if (settings.Grouping == SortingType.ByDesign)
            {
                List<Information.ProductCount> result = new List<Information.ProductCount>();
                foreach (Design d in searchD)
                {
                    List<Information.ProductCount> dc = GetDesignQuantities(new Design[] { d },
                        settings.IncludeControls,
                        settings.IncludeLuminaires,
                        false, includeZeros);
                    dc.Sort();
                    result.AddRange(dc);
                }
                // Wires are left out of the counts above; when included, the project-wide wire
                // schedule is appended unsorted after everything else.
                if (settings.IncludeWires)
                {
                    result.AddRange(project.Connections.WireSchedule2(true, true, 1.1, -1));
                }
                return result;
            }
            else
            {
                List<Information.ProductCount> result = GetDesignQuantities(searchD,
                    settings.IncludeControls,
                    settings.IncludeLuminaires,
                    false, includeZeros);
                result.Sort();
                if (settings.IncludeWires)
                {
                    result.AddRange(project.Connections.WireSchedule2(true, true, 1.1, -1));
                }
                return result;
            }
        }

        /// <summary>
        /// Groups the counts by ProductID text; products with no instances are included because
        /// includeZeros defaults to true.
        /// </summary>
        public IEnumerable<IGrouping<string, Information.ProductCount>> GetProjectQuantitiesGrouped(
            IList<Design> designs,
            bool Controls,
            bool Luminaires,
            bool Wires)
        {
            return GetProjectQuantities(designs, Controls, Luminaires, Wires).
                GroupBy(x => x.ProductID.ToString());
        }

        /// <summary>
        /// returns a ProductCount List of Control, Wire, Luminaire specific to a single design
        /// </summary>
        /// <param name="designs"></param>
        /// <param name="Controls"></param>
        /// <param name="Luminaires"></param>
        /// <param name="Wires"></param>
        /// <param name="includeZeros">Include Products with no instances</param>
        /// <returns></returns>
        public List<Information.ProductCount> GetDesignQuantities(
            IList<Design> designs,
            bool Controls,
            bool Luminaires,
            bool Wires, 
            bool includeZeros = true)
        {
            // Merges counts by schedule ID across every layout designer of the given designs, adds
            // zero rows if asked, then keeps the requested types, with CAT5e wire rows split into
            // one row per length.
            Dictionary<int, Information.ProductCount> schedule2 =
                        new Dictionary<int, Information.ProductCount>();

            foreach (Design td in designs)
            {
                foreach (BaseDesigner.BaseDesigner d in td.Designers)
                {
                    // Only designers named exactly "layout" are counted.
                    if (d.DesignerName == "layout")
                    {
                        
                        var insertsByProd = d.designManager.Entities.GetProductsGroupedByID();
                        var roomsByInsertID = d.designManager.Entities.GetProductRoomList();

                        foreach (IGrouping<int, ProductInsert> g in insertsByProd)
                        {
                            // A product already seen adds this designer's instance count, the
                            // designer, each instance's zone and any room it sits in to the
                            // existing row.
                            if (schedule2.ContainsKey(g.Key))
                            {
                                schedule2[g.Key].Quantity += g.Count();
                                schedule2[g.Key].AddDesign(d);
                                foreach (ProductInsert pr in g)
                                {
                                    schedule2[g.Key].AddZone(project.ZoneManager.GetProductZone(pr, d.DesignerID));
                                    if (roomsByInsertID.ContainsKey(pr.ID))
                                    {
                                        schedule2[g.Key].AddRoom(roomsByInsertID[pr.ID]);
                                    }
                                }
                            }
                            else
                            {
                                Information.ProductCount aPC = new Information.ProductCount(GetProduct(g.Key), g.Count());
                                aPC.AddDesign(d);
                                foreach (ProductInsert pr in g)
                                {
                                    aPC.AddZone(project.ZoneManager.GetProductZone(pr, d.DesignerID));
                                    if (roomsByInsertID.ContainsKey(pr.ID))
                                    {
                                        aPC.AddRoom(roomsByInsertID[pr.ID]);
                                    }
                                }
                                schedule2.Add(g.Key, aPC);
                            }
                            // Instances are appended for new and existing rows alike, so each
                            // product row lists every counted insert.
                            schedule2[g.Key].Instances.AddRange(g);
                        }

                        if (Wires)
                        {
                            // The wire schedule is project-wide and fetched once per layout
                            // designer; a wire row is added only when its ProductID is not already
                            // a key, so repeats are ignored.
                            List<Information.ProductCount> wps = project.Connections.WireSchedule2(true, true, 1.1, -1);
                            if (wps != null && wps.Count > 0)
                            {
                                foreach (Information.ProductCount wp in wps)
                                {
                                    if (!schedule2.ContainsKey(wp.ProductID))
                                    {
                                        schedule2.Add(wp.ProductID, wp);
                                    }
                                }
                            }
                        }
                    }
                }
            }


            // Adds a zero-count row for each schedule product not already present, so unplaced
            // products can show up in the list.
            if (includeZeros)
            {
                //if a product hasnt been found so far, add it with zero
                foreach (Information.Product p in schedule)
                {
                    if (!schedule2.ContainsKey(p.ID))
                    {
                        schedule2[p.ID] = new Information.ProductCount(p, 0);
                    }
                }
            }


            List<Information.ProductCount> sch1 = new List<Information.ProductCount>();
            List<Information.ProductCount> CAT5 = new List<Information.ProductCount>();
            foreach (KeyValuePair<int, Information.ProductCount> p in schedule2)
            {
                // Rows whose key is not a schedule ID are dropped here.
                Information.Product p2 = GetProduct(p.Key);
                if (p2 != null)
                {
                    if (p2.Type == Information.Product.ObjectType.Control && Controls)
                    {
                        sch1.Add(p.Value);
                    }
                    else if (p2.Type == Information.Product.ObjectType.Luminaire && Luminaires)
                    {
                        sch1.Add(p.Value);
                    }
                    else if (p2.Type == Information.Product.ObjectType.Wire && Wires)
                    {
                        //split CAT5 wires out
                        Information.ProductCount c = p.Value;
                        // For wires, only rows whose catalog is exactly "CAT5e" and that carry
                        // length detail are kept, as one row per length in ascending order; any
                        // other wire row is dropped. Detail {10: 4, 25: 2} gives "CAT5 10FT" with
                        // 4, then "CAT5 25FT" with 2.
                        if (c.Catalog == "CAT5e" && c.QuantityDetail != null)
                        {
                            foreach (double key in c.QuantityDetail.Keys.OrderBy(x => x))
                            {
                                // Each split row gets a product built on the spot, which is not
                                // added to the schedule but still takes a fresh ID from
                                // IdentityManager on every call.
                                Information.ProductCount wl = new Information.ProductCount(
                                    new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Wire, "CAT5e")
                                    {
                                        Catalog = Cat5Catalogs(key),
                                        ShortDescription = $"{key}' Pre terminated cable"
                                    },
                                    c.QuantityDetail[key]);
                                CAT5.Add(wl);
                            }
                        }
                    }
                }
            }

            //wires are last.
            if (CAT5.Count > 0)
            {
                // Wire rows go after all control and luminaire rows.
                sch1.AddRange(CAT5);
            }

            return sch1;
        }

        /// <summary>
        /// A null design list means every design in the project.
        /// </summary>
        public List<Information.ProductCount> GetProjectQuantitiesByRoom(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            if (designs == null)
            {
                return GetDesignQuantitiesByRoom(project.Designs, Controls, Luminaires, Wires);
            }
            else
            {
                return GetDesignQuantitiesByRoom(designs, Controls, Luminaires, Wires);
            }
        }

        /// <summary>
        /// Counts per room for each layout designer: one row per product per room, then one row per
        /// product for inserts in no room, then wire rows split by length under a "CAT5 Estimate"
        /// room.
        /// </summary>
        public List<Information.ProductCount> GetDesignQuantitiesByRoom(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            List<Information.ProductCount> result = new List<Information.ProductCount>();

            foreach (Design td in designs)
            {
                foreach (BaseDesigner.BaseDesigner d in td.Designers)
                {
                    if (d.DesignerName == "layout")
                    {
                        Dictionary<int, ProductInsert> inRooms = new Dictionary<int, ProductInsert>();
                        Dictionary<int, ProductInsert> notInRooms = new Dictionary<int, ProductInsert>();
                        //all products in design
                        var prods = d.designManager.Entities.GetProductsGroupedByID();

                        var roomList = d.designManager.Entities.GetProductsGroupedByRoom();

                        //prods from rooms
                        foreach (var kvp in roomList)
                        {
                            // Inside each room, inserts are grouped by ProductID in ascending
                            // order; an insert listed under two rooms is counted in both.
                            var roomProds = kvp.Value.GroupBy(x => x.ProductID).OrderBy(x => x.Key);
                            if (roomProds != null)
                            {
                                foreach (var g in roomProds)
                                {
                                    Information.ProductCount toAdd = new Information.ProductCount(GetProduct(g.Key), g.Count());
                                    toAdd.AddRoom(kvp.Key);
                                    toAdd.Instances.AddRange(g);
                                    foreach (var pr in g)
                                    {
                                        toAdd.AddZone(project.ZoneManager.GetProductZone(pr, d.DesignerID));
                                        inRooms[pr.ID] = pr;
                                    }
                                    result.Add(toAdd);
                                }
                            }
                        }

                        // Inserts not collected from any room are counted separately, without a
                        // room.
                        foreach (ProductInsert p in d.designManager.Entities.Products)
                        {
                            if (!inRooms.ContainsKey(p.ID))
                            {
                                notInRooms[p.ID] = p;
                            }
                        }

                        var notInRoomProds = notInRooms.Values.GroupBy(x => x.ProductID).OrderBy(x => x.Key);
                        if (notInRoomProds != null)
                        {
                            foreach (var g in notInRoomProds)
                            {
                                Information.ProductCount toAdd = new Information.ProductCount(GetProduct(g.Key), g.Count());
                                toAdd.Instances.AddRange(g);
                                foreach (var pr in g)
                                {
                                    toAdd.AddZone(project.ZoneManager.GetProductZone(pr, d.DesignerID));
                                }
                                result.Add(toAdd);
                            }
                        }

                        //add wires at end
                        List<Information.ProductCount> wireCounts = project.Connections.WireSchedule2(true, true, 1.1, -1);
                        // The project-wide wire schedule is added for a designer only while the
                        // result has no row with catalog "CAT5e".
                        if (wireCounts != null && wireCounts.Count > 0)
                        {
                            if (!result.Exists(x => (x.Catalog.Equals("CAT5e"))))
                            {
                                result.AddRange(wireCounts);
                            }
                        }
                    }
                }
            }

            List<Information.ProductCount> sch1 = new List<Information.ProductCount>();
            List<Information.ProductCount> CAT5 = new List<Information.ProductCount>();
            // Each row's ProductID is expected to be in the schedule, since its type is read
            // directly. Unlike GetDesignQuantities, any wire row with length detail is split, not
            // only rows whose catalog is CAT5e.
            foreach (Information.ProductCount p in result)
            {
                Information.Product p2 = GetProduct(p.ProductID);
                if (p2.Type == Information.Product.ObjectType.Control && Controls)
                {
                    sch1.Add(p);
                }
                else if (p2.Type == Information.Product.ObjectType.Luminaire && Luminaires)
                {
                    sch1.Add(p);
                }
                else if (p2.Type == Information.Product.ObjectType.Wire && Wires)
                {
                    //split CAT5 wires out
                    if (p.QuantityDetail != null)
                    {
                        foreach (double key in p.QuantityDetail.Keys.OrderBy(x => x))
                        {
                            Information.ProductCount wl = new Information.ProductCount(
                                new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Wire, "CAT5e")
                                {
                                    Catalog = Cat5Catalogs(key),
                                    ShortDescription = $"{key}' Pre terminated cable"
                                },
                                p.QuantityDetail[key]);
                            // Split rows go under a placeholder room with ID -1, no outline and
                            // the name "CAT5 Estimate", so room grouping gathers them together.
                            wl.AddRoom(new Room(-1, "CAT5 Estimate", new Vector3[0]));
                            CAT5.Add(wl);
                        }
                    }
                }
            }

            if (CAT5.Count > 0)
            {
                sch1.AddRange(CAT5);
            }

            return sch1;
        }

        /// <summary>
        /// A null design list means every design in the project.
        /// </summary>
        public List<Information.ProductCount> GetProjectQuantitiesByZone(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            if (designs == null)
            {
                return GetDesignQuantitiesByZone(project.Designs, Controls, Luminaires, Wires);
            }
            else
            {
                return GetDesignQuantitiesByZone(designs, Controls, Luminaires, Wires);
            }
        }

        /// <summary>
        /// Groups the zone rows by their ZoneNames text.
        /// </summary>
        public IEnumerable<IGrouping<string, Information.ProductCount>> GetProjectQuantitiesByZoneGrouped(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            return GetProjectQuantitiesByZone(designs, Controls, Luminaires, Wires).
                GroupBy(x => x.ZoneNames);
        }

        /// <summary>
        /// Groups the room rows by their RoomNames text.
        /// </summary>
        public IEnumerable<IGrouping<string, Information.ProductCount>> GetProjectQuantitiesByRoomGrouped(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            return GetProjectQuantitiesByRoom(designs, Controls, Luminaires, Wires).
                GroupBy(x => x.RoomNames);
        }

        /// <summary>
        /// Counts each design through its layout designer, sorted per design and with zero rows,
        /// adds wire rows split by length, and groups everything by DesignNames.
        /// </summary>
        public IEnumerable<IGrouping<string, Information.ProductCount>> GetProjectQuantitiesByDesignGrouped(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            List<Information.ProductCount> result = new List<Information.ProductCount>();

            if (designs == null)
            {
                designs = project.Designs;
            }

            foreach (Design d in designs)
            {
                BaseDesigner.BaseDesigner layout = d.GetLayoutDesigner();
                if (layout != null)
                {
                    // Calls the drawing overload with the layout designer's ID; a design with no
                    // layout designer is skipped.
                    List<Information.ProductCount> pc = GetProjectQuantities(layout.DesignerID, Controls, Luminaires, false, true);
                    pc.Sort();
                    result.AddRange(pc);
                }
            }

            //check and add wires
            if (Wires)
            {
                List<Information.ProductCount> wireCounts = project.Connections.WireSchedule2(true, true, 1.1, -1);
                if (wireCounts != null && wireCounts.Count > 0)
                {
                    foreach (Information.ProductCount pc in wireCounts)
                    {
                        // Any wire row with length detail is split here. These rows have no design
                        // added, so they group under whatever DesignNames gives for no designs, as
                        // do the zero-count rows.
                        if (pc.QuantityDetail != null)
                        {
                            foreach (double key in pc.QuantityDetail.Keys.OrderBy(x => x))
                            {
                                Information.ProductCount wl = new Information.ProductCount(
                                    new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Wire, "CAT5e")
                                    {
                                        Catalog = Cat5Catalogs(key),
                                        ShortDescription = $"{key}' Pre terminated cable"
                                    },
                                    pc.QuantityDetail[key]);
                                result.Add(wl);
                            }
                        }                            
                    }
                }
            }
            return result.GroupBy(x => x.DesignNames);
        }

        /// <summary>
        /// Returns null for a sort value with no case.
        /// </summary>
        public IEnumerable<IGrouping<string, Information.ProductCount>> GetGroupedQuantities(SortingType sort,
            List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            switch (sort)
            {
                case SortingType.ByDesign:
                    return GetProjectQuantitiesByDesignGrouped(designs, Controls, Luminaires, Wires);

                case SortingType.ByProduct:
                    return GetProjectQuantitiesGrouped(designs, Controls, Luminaires, Wires);

                case SortingType.ByRoom:
                    return GetProjectQuantitiesByRoomGrouped(designs, Controls, Luminaires, Wires);

                case SortingType.ByZone:
                    return GetProjectQuantitiesByZoneGrouped(designs, Controls, Luminaires, Wires);
                    
                default:
                    break;
            }
            return null;
        }

        /// <param name="grouping"></param>
        /// <returns></returns>
        public Dictionary<string, List<ProductInsert>> GetInsertsByDesignGrouped(IEnumerable<IGrouping<string, Information.ProductCount>> grouping)
        {
            // Flattens each group's instances into one list sorted by insert ID, keyed by the
            // group key.
            Dictionary<string, List<ProductInsert>> result = new Dictionary<string, List<ProductInsert>>();
            foreach (var g in grouping)
            {
                List<ProductInsert> inserts = new List<ProductInsert>();
                foreach (var pc in g)
                {
                    inserts.AddRange(pc.Instances);
                }
                result[g.Key] = inserts.OrderBy(x => x.ID).ToList();
            }
            return result;
        }

        /// <summary>
        /// Counts per zone for each layout designer: one row per product per zone, then one row per
        /// product for inserts in no zone, each tagged with the rooms its inserts sit in, then wire
        /// rows under a "CAT5 Estimate" zone.
        /// </summary>
        public List<Information.ProductCount> GetDesignQuantitiesByZone(List<Design> designs,
            bool Controls, bool Luminaires, bool Wires)
        {
            List<Information.ProductCount> sch1 = new List<Information.ProductCount>();

            // inZones is shared across all designers and not cleared in this method, while
            // notInZones is cleared for each designer.
            Dictionary<int, ProductInsert> inZones = new Dictionary<int, ProductInsert>();
            Dictionary<int, ProductInsert> notInZones = new Dictionary<int, ProductInsert>();

            foreach (Design td in designs)
            {
                foreach (BaseDesigner.BaseDesigner d in td.Designers)
                {
                    if (d.DesignerName == "layout")
                    {
                        //all products in design
                        var prods = d.designManager.Entities.GetProductsGroupedByID();

                        var roomList = d.designManager.Entities.GetProductsGroupedByRoom();

                        var zoneList = project.ZoneManager.GetZonesByDrawing(d.DesignerID);
                        foreach (Information.Zone z in zoneList)
                        {
                            // Zone rows are not sorted here; the final OrderBy on ZoneNames orders
                            // them.
                            var zoneProds = z.ContainedProducts.Values.GroupBy(x => x.ProductID);
                            if (zoneProds != null)
                            {
                                foreach (var g in zoneProds)
                                {
                                    Information.ProductCount toAdd = new Information.ProductCount(GetProduct(g.Key), g.Count());
                                    toAdd.Instances.AddRange(g);
                                    toAdd.AddZone(z);
                                    sch1.Add(toAdd);
                                    // A room is added to the row when any of the row's inserts
                                    // lies in it; the inner break stops after the first match for
                                    // that room.
                                    foreach (var kvp in roomList)
                                    {
                                        foreach (var p in g)
                                        {
                                            if (kvp.Value.Contains(p))
                                            {
                                                toAdd.AddRoom(kvp.Key);
                                                break;
                                            }
                                        }
                                    }
                                }
                            }

                            foreach (ProductInsert p in z.ContainedProducts.Values)
                            {
                                inZones[p.ID] = p;
                            }
                        }

                        notInZones.Clear();
                        foreach (ProductInsert p in d.designManager.Entities.Products)
                        {
                            if (!inZones.ContainsKey(p.ID))
                            {
                                notInZones[p.ID] = p;
                            }
                        }

                        var notInZoneProds = notInZones.Values.GroupBy(x => x.ProductID).OrderBy(x => x.Key);
                        if (notInZoneProds != null)
                        {
                            foreach (var g in notInZoneProds)
                            {
                                Information.ProductCount toAdd = new Information.ProductCount(GetProduct(g.Key), g.Count());
                                toAdd.Instances.AddRange(g);
                                foreach (ProductInsert p in g)
                                {
                                    // Inserts outside every zone still get whatever zone
                                    // GetProductZone reports, and each adds the first room that
                                    // holds it.
                                    toAdd.AddZone(project.ZoneManager.GetProductZone(p, d.DesignerID));
                                    foreach (var kvp in roomList)
                                    {
                                        if (kvp.Value.Contains(p))
                                        {
                                            toAdd.AddRoom(kvp.Key);
                                            break;
                                        }
                                    }
                                }
                                sch1.Add(toAdd);
                            }
                        }

                        //add wires at end
                        List<Information.ProductCount> wireCounts = project.Connections.WireSchedule2(false, true, 1.1, -1);
                        // Here the wire schedule is requested with false as its first argument,
                        // unlike the other quantity methods, and is added only while no row has
                        // catalog "CAT5e".
                        if (wireCounts != null && wireCounts.Count > 0)
                        {
                            if (!sch1.Exists(x => (x.Catalog.Equals("CAT5e"))))
                            {
                                sch1.AddRange(wireCounts);
                            }
                        }
                    }
                }
            }

            List<Information.ProductCount> sch2 = new List<Information.ProductCount>();
            List<Information.ProductCount> CAT5 = new List<Information.ProductCount>();
            foreach (Information.ProductCount p in sch1)
            {
                Information.Product p2 = GetProduct(p.ProductID);
                if (p2.Type == Information.Product.ObjectType.Control && Controls)
                {
                    sch2.Add(p);
                }
                else if (p2.Type == Information.Product.ObjectType.Luminaire && Luminaires)
                {
                    sch2.Add(p);
                }
                else if (p2.Type == Information.Product.ObjectType.Wire && Wires)
                {
                    //split CAT5 wires out
                    if (p.QuantityDetail != null)
                    {
                        foreach (double key in p.QuantityDetail.Keys.OrderBy(x => x))
                        {
                            Information.ProductCount wl = new Information.ProductCount(
                                new Information.Product(IdentityManager.GetNewID(), Information.Product.ObjectType.Wire, "CAT5e")
                                {
                                    Catalog = Cat5Catalogs(key),
                                    ShortDescription = $"{key}' Pre terminated cable"
                                },
                                p.QuantityDetail[key]);
                            // Split wire rows get a placeholder zone built with -1, -1 and
                            // labelled "CAT5 Estimate".
                            Information.Zone z3 = new Information.Zone(-1, -1);
                            z3.Label = "CAT5 Estimate";
                            wl.AddZone(z3);
                            CAT5.Add(wl);
                        }
                    }
                }
            }

            // Sorting by ZoneNames happens before the wire rows are appended, so they stay at the
            // end.
            sch2 = sch2.OrderBy(x => x.ZoneNames).ToList();

            if (CAT5.Count > 0)
            {
                sch2.AddRange(CAT5);
            }

            return sch2;
        }

        /// <summary>
        /// Maps an exact length to a catalog text in upper case: 10 gives "CAT5 10FT", 0.5 gives
        /// "CAT5 6IN", and a length not in the table, such as 12, gives "CAT5". Matching is exact
        /// double equality.
        /// </summary>
        public static string Cat5Catalogs(double length)
        {
            Dictionary<double, string> catalogLookup = new Dictionary<double, string>()
            { {.5,"CAT5 6IN"},
              {1,"cat5 1FT"},
              {2,"cat5 2FT"},
              {5,"cat5 5FT"},
              {8,"cat5 8FT"},
              {10,"cat5 10FT"},
              {15,"cat5 15FT"},
              {20,"cat5 20FT"},
              {25,"cat5 25FT"},
              {30,"cat5 30FT"},
              {35,"cat5 35FT"},
              {40,"cat5 40FT"},
              {50,"cat5 50FT"},
              {75,"cat5 75FT"},
              {100,"cat5 100FT"},
              {150,"cat5 150FT"},
              {200,"cat5 200FT"},
              {250,"cat5 250FT"},
              {300,"cat5 300FT"}
            };

            if (catalogLookup.ContainsKey(length))
            {
                return catalogLookup[length].ToUpperInvariant();
            }
            return "CAT5";
        }

        /// <summary>
        /// Grouping modes used by GetGroupedQuantities and by ScheduleSettings.Grouping.
        /// </summary>
        public enum SortingType { ByProduct, ByRoom, ByZone, ByDesign }

        /// <summary>
        /// For each product whose data folder exists in both the common and project trees,
        /// overwrites project files with the common copy when a file of the same name has a
        /// different size. Files found only in the common folder are not copied, and same-size
        /// files are not compared by content.
        /// </summary>
        public void SyncProductFilesToProject(string fileTypes = "*.*")
        {
            if (project != null)
            {
                foreach (Information.Product p in schedule)
                {
                    if (!string.IsNullOrEmpty(p.DataPath))
                    {
                        var cpath = project.Properties.CommonProductsPath + p.DataPath;
                        var ppath = project.Properties.ProjectProductsPath + p.DataPath;

                        if (Directory.Exists(ppath) && Directory.Exists(cpath))
                        {
                            DirectoryInfo d = new DirectoryInfo(cpath);
                            DirectoryInfo p2 = new DirectoryInfo(ppath);
                            FileInfo[] commonDocs = d.GetFiles(fileTypes, SearchOption.AllDirectories);
                            FileInfo[] projDocs = p2.GetFiles(fileTypes, SearchOption.AllDirectories);

                            foreach (FileInfo f in commonDocs)
                            {
                                foreach (FileInfo f2 in projDocs)
                                {
                                    // Names are matched across all subfolders, but the copy lands
                                    // at ppath plus the bare name; the break stops after the first
                                    // matching project file.
                                    if (f2.Name == f.Name && f2.Length != f.Length)
                                    {
                                        FileIO.CopyFile(f.FullName, (ppath + f.Name));
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
