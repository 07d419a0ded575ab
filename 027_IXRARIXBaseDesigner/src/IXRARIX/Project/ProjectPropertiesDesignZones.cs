/*
 * Keeps a project's metadata, its designs and the zones that group products on drawings.
 * ProjectProperties holds paths and authoring details; its component attributes set how a property
 * grid shows and locks each value, and SetPropertyReadOnly can change a lock at run time. Design
 * owns a data folder and a list of designers, and deletes a designer's folder when that designer
 * is removed. ZoneController stores zones by ID, each tied to one drawing, and keeps zone
 * membership, outline entities and product "Zone" attributes in step with that drawing's entity
 * manager. Zones are saved with protobuf-net; SetZoneList adopts loaded zones, reseeds new IDs and
 * rebinds contained products to the designer's live entities.
 */
using Newtonsoft.Json;
using ProtoBuf;
using ProtoBuf.Meta;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using IXRARIX.Common;
using System.ComponentModel;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;

namespace IXRARIX.Project
{
    [Serializable]
    public class ProjectProperties : IProjectFolders
    {
        /// <summary>
        /// Owning project; it stays null when the parameterless constructor is used.
        /// </summary>
        public Project project;
        /// <summary>
        /// Per-component integer versions, one property for each saved part of the project.
        /// </summary>
        public FileVersioning Versioning = new FileVersioning();

        /// <summary>
        /// Leaves every property at its default and project null.
        /// </summary>
        public ProjectProperties() { }
        public ProjectProperties(Project project)
        {
            this.project = project;

            // Only this constructor turns title block syncing on and fills in a default company
            // text.
            this.SyncTitleBlocks = true;
            this.Company = "Example Company";
        }

        public int CloudID { get; set; }
        public string Title { get; set; }
        public string Summary { get; set; }
        public string Location { get; set; }
        public string ProjectNumber { get; set; }
        public string PreparedFor { get; set; }
        /// <summary>
        /// ReadOnly and Category decide whether a property grid locks the value and which group it
        /// appears under; SetPropertyReadOnly can change the lock later.
        /// </summary>
        [ReadOnlyAttribute(true), Category("File")]
        public string FileName { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string ProjectDataPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string ProjectProductsPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string CommonApplicationPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string CommonProductsPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string ProjectTempPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string ProjectSubmittalPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public string CommonSubmittalPath { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public bool ReadOnly { get; set; }

        //--------------------------------------------------

        public int Compatibility { get; set; }
        [ReadOnlyAttribute(true), Category("File")]
        public String CurrentUser { get; set; }
        [ReadOnlyAttribute(true), Category("Created")]
        public string CreatedBy { get; set; }
        [ReadOnlyAttribute(false), Category("Created")]
        public DateTime Created { get; set; }
        public DateTime Modified { get; set; }
        [Category("Project")]
        public string Company { get; set; }
        [Category("Project")]
        public string AgencyNumber { get; set; }
        [Category("Project")]
        public bool SyncTitleBlocks { get; set; }
        public string LastSavedApplicationVersion { get; set;}
        public string InitialTemplateFilename { get; set; }

        /// <summary>
        /// Sets the private isReadOnly field of the ReadOnlyAttribute on the named property's
        /// descriptor through reflection, so a property grid sees the new lock.
        /// </summary>
        public void SetPropertyReadOnly(object ParentClass, //The object parent.
                             string PropertyName, //Name of property to change.
                             bool Value) //If true then property is readonly.
        {
            try
            {
                // The indexer returns null for an unknown property name, and the next line then
                // fails inside the try.
                var descriptor = TypeDescriptor.GetProperties(ParentClass.GetType())[PropertyName];
                ReadOnlyAttribute attribute = (ReadOnlyAttribute)descriptor.Attributes[typeof(ReadOnlyAttribute)];
                attribute.GetType().GetField("isReadOnly", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(attribute, Value);
            }
            catch (Exception)
            {
                // Any failure lands here: an unknown property, a property with no
                // ReadOnlyAttribute, or an attribute type without that private field. It is
                // reported as one Exception with this fixed message.
                throw new Exception("Cannot set property decoration.");
            }
        }

        public class FileVersioning
        {
            public int Project { get; set; }
            public int Layout { get; set; }
            public int Print { get; set; }
            public int Riser { get; set; }
            public int EntityManager { get; set; }
            public int ProductManager { get; set; }
            public int ZoneManager { get; set; }
            public int ConnectionManager{ get; set; }
        }
    }

    public class Design
    {
        public Project project;
        
        [Category("Design"), Browsable(false)]
        public int DesignID { get; set; }
        
        [Category("Design")]
        public string Title { get; set; }
        
        [Category("Design")]
        public string Summary { get; set; }

        [Category("Design"), Browsable(false)]
        public bool isPrintPacket { get; set; }

        /// <summary>
        /// Built by string concatenation, so ProjectDataPath has to end with a separator. For
        /// example, "C:\P\" and DesignID 7 give "C:\P\design_7\", or "C:\P\printpacket_7\" when
        /// isPrintPacket is set.
        /// </summary>
        public string DesignDataPath
        {
            get
            {
                string folder = project.Properties.ProjectDataPath + "design_" + DesignID.ToString() + "\\";
                if (this.isPrintPacket)
                    folder = project.Properties.ProjectDataPath + "printpacket_" + DesignID.ToString() + "\\";
                return folder;
            }
        }

        public List<BaseDesigner.BaseDesigner> Designers;
        /// <summary>
        /// An id of 0 asks the project for a new ID. project and DesignID have to be set before
        /// DesignDataPath is read, because that path is made from both.
        /// </summary>
        public Design(string name, string summary, int id, Project parentProject)
        {
            project = parentProject;

            if (id == 0)
                id = project.CreateID();

            DesignID = id;
            Title = name;
            Summary = summary;
            // The design folder is created or checked at construction time, before any designer is
            // added.
            FileIO.CreateAndValidateDirectory(DesignDataPath);
            Designers = new List<BaseDesigner.BaseDesigner>();
        }

        /// <summary>
        /// Returns the first designer named "layout", or null when there is none.
        /// </summary>
        public BaseDesigner.BaseDesigner GetLayoutDesigner() {
            foreach (BaseDesigner.BaseDesigner designer in this.Designers) {
                if (designer.DesignerName == "layout")
                    return designer;
            }
            return null; 
        }
        //Delete the unused design folder
        private bool RemoveDesignerDataPath(int designerID)
        {
            if (Designers != null)
            {
                var designer = Designers.Where(x => x.DesignerID == designerID).FirstOrDefault();
                if (designer != null && Directory.Exists(designer.DesignerDataPath))
                {
                    try
                    {
                        string errorMessage = "";
                        FileIO.DeleteEntireDirectory(designer.DesignerDataPath, true, ref errorMessage);
                        return true;
                    }
                    catch
                    { }
                }
            }
            return false;
        }
        public void RemoveDesigner(int designerID)
        {
            if (Designers != null)
            {
                // An unknown ID gives null, which the overload below ignores.
                var designer = Designers.Where(x => x.DesignerID == designerID).FirstOrDefault();
                this.RemoveDesigner(designer);
            }
        }
        public void RemoveAllDesigners()
        {
            if (Designers != null)
            {
                // Only folders are deleted inside this loop, so enumerating Designers is safe; the
                // list is cleared afterwards.
                foreach (var designer in Designers)
                {
                    this.RemoveDesignerDataPath(designer.DesignerID);
                }
                Designers.Clear();
            }
        }
        public void RemoveDesigner(BaseDesigner.BaseDesigner designer)
        {
            if (Designers != null && designer != null)
            {
                this.RemoveDesignerDataPath(designer.DesignerID);
                Designers.Remove(designer);
            }
        }
    }


    public class ZoneController
    {
        /// <summary>
        /// Hands out zone IDs. It is not serialized and is reseeded from the highest stored key
        /// after loading or adopting zones.
        /// </summary>
        private IDManager idManager;
        public ZoneController(Project project)
        {
            this.project = project;
            this.idManager = new IDManager(1);
            Zones = new Dictionary<int, Zone>();
            Groups = new Dictionary<int, string>();
        }

        /// <summary>
        /// Used by byteToObject as the deserialization target, so project is null until a caller
        /// sets it.
        /// </summary>
        public ZoneController()
        {
            this.idManager = new IDManager(1);
            Zones = new Dictionary<int, Zone>();
            Groups = new Dictionary<int, string>();
        }

        /// <summary>
        /// Registered as protobuf-net's after-deserialize callback in MetaInfoVersion1. Without it,
        /// new zones would start from ID 1 again and could overwrite loaded ones.
        /// </summary>
        protected void OnDeserialized()
        {
            this.idManager = new IDManager(GetHighestID());
        }

        public void SetZoneList(ZoneController zoneMgr, BaseDesigner.BaseDesigner designer)
        {
            // The dictionaries are reference types, so this controller and zoneMgr now share the
            // same Zones and Groups objects.
            this.Zones = zoneMgr.Zones;
            this.Groups = zoneMgr.Groups;
            this.idManager = new IDManager(GetHighestID());
            this.UpdateProductInsertReferences(designer);
        }
        public Project project { get; set; }
        public Dictionary<int, Zone> Zones;
        public Dictionary<int, string> Groups;

        public Zone GetZone(int id)
        {
            // Returns null for an unknown ID instead of throwing.
            if(Zones.ContainsKey(id))
                return Zones[id];
            return null;
        }

        //Check to see if zone outline was removed
        public void SyncZonesAndEntities(int DrawingID)
        {
            // Rebuilds each outlined zone's product list from its surviving polyline outlines.
            // Outline IDs whose entity no longer exists are dropped, and zones that end up with no
            // outlines are removed. Zones with no outlines at all are left alone.
            BaseDesigner.BaseDesigner designer = project.GetDrawing(DrawingID);
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            List<Zone> _zones = new List<Zone>();
            if (designer != null)
            {
                foreach (Zone z in zones)
                {
                    if (z.OutlineIDs != null && z.OutlineIDs.Count > 0)
                    {
                        // The list is cleared first, so products outside every remaining outline
                        // drop out. For example, with OutlineIDs {10, 11} where 10 is a polyline
                        // and 11 is gone, the products inside 10 are added, 11 is removed and the
                        // zone stays.
                        z.ContainedProducts.Clear();
                        //Check to see if any outlines has been removed and re-assign the new products inside
                        List<int> _ints = new List<int>();
                        foreach (int id in z.OutlineIDs)
                        {
                            BaseDesigner.Drawing.Entity _ent = designer.designManager.Entities.GetEntity(id);
                            // Outline IDs that refer to other live entities, such as Text labels,
                            // are kept but add no products.
                            if (_ent != null && _ent is BaseDesigner.Drawing.Polyline )
                            {
                                BaseDesigner.Drawing.Polyline ent = (BaseDesigner.Drawing.Polyline)_ent;
                                z.AddToZone(designer.designManager.Entities.GetProductsInRegion(ent.Vertices));
                            }
                            else if (_ent == null)
                            {
                                // Missing IDs are collected and removed after the loop, because
                                // removing them from OutlineIDs during the foreach would break the
                                // enumeration.
                                _ints.Add(id);
                            }
                        }
                        if (_ints.Count > 0) // if outlines was removed then remove from idlist
                        {
                           foreach (int id in _ints) {
                               z.OutlineIDs.Remove(id);
                            }
                            if (z.OutlineIDs.Count == 0) // all outlines removed then remove from zones list
                            {
                                _zones.Add(z);
                            }
                        }
                    }
                }
            }
            else if (designer == null && zones.Count > 0) // zone drawing was removed then zones is invalid, now remove
            {
                _zones.AddRange(zones);
            }
            ///Remove invalid zones
            foreach (Zone z in _zones)
            {
                Zones.Remove(z.ID);
            }
        }

        public bool RemoveZone(Zone z) {
            if (z != null && Zones.ContainsKey(z.ID))
            {
                Zones.Remove(z.ID);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Makes each zone's outline entities match the zone: polylines get its highlight colour
        /// and line style, and Text entities get its colour and label text. Only entities that
        /// actually change are reported.
        /// </summary>
        public BaseDesigner.EntityManager.EntityChanges SyncZonesOutlineEnts(int DrawingID)
        {
            BaseDesigner.EntityManager.EntityChanges changes = new BaseDesigner.EntityManager.EntityChanges();
            BaseDesigner.BaseDesigner designer = project.GetDrawing(DrawingID);
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            if (designer != null)
            {
                foreach (Zone z in zones)
                {
                    if (z.OutlineIDs != null && z.OutlineIDs.Count > 0)
                    {
                        foreach (int id in z.OutlineIDs)
                        {
                            BaseDesigner.Drawing.Entity ent = designer.designManager.Entities.GetEntity(id);
                            if (ent != null && ent is BaseDesigner.Drawing.Polyline)
                            {

                                BaseDesigner.Drawing.Polyline outline = (BaseDesigner.Drawing.Polyline)ent;
                                if (outline.Color != z.HightlightColor)
                                {
                                    outline.Color = z.HightlightColor;
                                    changes.ModifiedEnt(outline);
                                }

                                if (outline.Style != z.LineStyle)
                                {
                                    outline.Style = z.LineStyle;
                                    changes.ModifiedEnt(outline);
                                }
                            }
                            else if (ent != null && ent is BaseDesigner.Drawing.Text)
                            {
                                BaseDesigner.Drawing.Text label = (BaseDesigner.Drawing.Text)ent;
                                if (label.Content != z.Label || label.Color != z.HightlightColor)
                                {
                                    label.Color = z.HightlightColor;
                                    label.Content = z.Label;
                                    changes.ModifiedEnt(label);
                                }
                            }
                        }
                    }
                }
            }
            return changes;
        }

        /// <summary>
        /// Flattens the outline IDs of all zones on the drawing into one array, in zone order.
        /// </summary>
        public int[] GetDrawingZoneEntitiesIDs(int DrawingID)
        {
            List<int> ids = new List<int>();
            foreach (Zone z in GetZonesByDrawing(DrawingID))
            {
                if (z.OutlineIDs != null && z.OutlineIDs.Count > 0)
                {
                    ids.AddRange(z.OutlineIDs);
                }
            }
            return ids.ToArray();
        }

        /// <summary>
        /// Clears the "Zone" attribute of every product on the drawing that has one, then lets each
        /// zone write its own label. Clearing comes first, so products no longer in any zone end up
        /// with an empty value.
        /// </summary>
        public BaseDesigner.EntityManager.EntityChanges SyncZonesProductLabels(int DrawingID)
        {
            BaseDesigner.EntityManager.EntityChanges changes = new BaseDesigner.EntityManager.EntityChanges();
            BaseDesigner.BaseDesigner designer = project.GetDrawing(DrawingID);
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            if (designer != null)
            {
                //Remove all current labels
                foreach (BaseDesigner.Drawing.ProductInsert prod in designer.designManager.Entities.Products)
                {
                    if (prod.Attributes.ContainsKey("Zone"))
                    {
                        prod.Attributes["Zone"].Value = "";
                        changes.ModifiedEnt(prod);
                    }
                }
                foreach (Zone z in zones)
                {
                    // Each zone applies its label using the drawing's show-zone-labels flag and
                    // product label height, and reports the entities it changed.
                    changes.ModifiedEnts(z.AddZoneLable(designer.designManager.Entities.ShowProductZoneLabels, designer.designManager.Entities.ProductLabelHeight, designer));
                }
            }
            return changes;
        }

        /// <summary>
        /// When a selected polyline is one of a zone's outlines, removes every entity listed in
        /// that zone's OutlineIDs, labels included. OutlineIDs itself is not changed here; the
        /// missing IDs are pruned by the next SyncZonesAndEntities.
        /// </summary>
        public BaseDesigner.EntityManager.EntityChanges SyncZonesForErase(int DrawingID, IList<BaseDesigner.Drawing.Entity> selected)
        {
            BaseDesigner.EntityManager.EntityChanges changes = new BaseDesigner.EntityManager.EntityChanges();
           
            BaseDesigner.BaseDesigner designer = project.GetDrawing(DrawingID);
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            if (designer != null)
            {  
                foreach (Zone z in zones)
                {
                    if (z.OutlineIDs != null && z.OutlineIDs.Count > 0)
                    {
                        foreach (BaseDesigner.Drawing.Entity e in selected)
                        {
                            if (z.OutlineIDs.Contains(e.ID) && e is BaseDesigner.Drawing.Polyline)
                            {
                                foreach (int id in z.OutlineIDs)
                                {
                                    changes.RemovedEnt(designer.designManager.Entities.RemoveEntity(id));
                                }
                            }
                        }
                    }
                }
            }
            return changes;
        }

        /// <summary>
        /// Linear scan over all zones; returns a new list, which is empty when the drawing has no
        /// zones.
        /// </summary>
        public List<Zone> GetZonesByDrawing(int DrawingID)
        {
            List<Zone> zones = new List<Zone>();
            foreach (Zone zn in Zones.Values)
            {
                if (zn.DrawingID == DrawingID)
                {
                    zones.Add(zn);
                }
            }
            return zones;
        }
        /// <summary>
        /// A product can be in several zones, so every zone on the drawing that contains its ID is
        /// returned.
        /// </summary>
        public List<Zone> GetProductZone(BaseDesigner.Drawing.ProductInsert prod, int DrawingID)
        {
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            List<Zone> result = new List<Zone>();

            foreach (Zone z in zones)
            {
                if (z.ContainedProducts.ContainsKey(prod.ID))
                    result.Add(z);
            }

            return result;
        }

        /// <summary>
        /// Maps each zone on the drawing to true if it contains at least one of the products; the
        /// inner loop stops at the first hit.
        /// </summary>
        public Dictionary<Zone, bool> GetProductsZones(IList<BaseDesigner.Drawing.ProductInsert> products, int DrawingID)
        {
            List<Zone> zones = GetZonesByDrawing(DrawingID);
            Dictionary<Zone, bool> result = new Dictionary<Zone, bool>();
            foreach (Zone z in zones)
            {
                result[z] = false;
                foreach (BaseDesigner.Drawing.ProductInsert prod in products)
                {
                    if (z.ContainedProducts.ContainsKey(prod.ID))
                    {
                        result[z] = true;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the first zone on the drawing whose OutlineIDs contain the entity's ID, or null.
        /// </summary>
        public Zone GetZoneFromOutline(BaseDesigner.Drawing.Entity outline, int DrawingID)
        {
            var zns = GetZonesByDrawing(DrawingID);
            foreach (Zone z in zns)
            {
                if (z.OutlineIDs != null && z.OutlineIDs.Contains(outline.ID))
                {
                    return z;
                }
            }
            return null;
        }

        public void AddProductsToZones(IList<Zone> zones, IList<BaseDesigner.Drawing.ProductInsert> products)
        {
            foreach (Zone z in zones)
            {
                z.AddToZone(products);
            }
        }

        /// <summary>
        /// The default name is taken before the zone is stored, so the count does not include the
        /// new zone. With two zones, ConvertInttoAlpha is passed 3.
        /// </summary>
        public Zone AddZone(int drawingID, IList<BaseDesigner.Drawing.ProductInsert> products)
        {
            Zone zn = new Zone(idManager.GetNewID(), drawingID);
            zn.AddToZone(products);
            zn.Label = this.NextDefaultZoneName();
            Zones[zn.ID] = zn;
            return zn;
        }
        public Zone AddZone(string lbl, int drawingID, BaseDesigner.Drawing.ProductInsert product)
        {
            Zone zn = new Zone(idManager.GetNewID(), drawingID);
            zn.AddToZone(product);
            zn.Label = lbl;
            Zones[zn.ID] = zn;
            return zn;
        }

        /// <summary>
        /// Removes the products from every zone on the given drawing. IDs a zone does not hold are
        /// skipped.
        /// </summary>
        public void RemoveFromZone(int drawingID, BaseDesigner.Drawing.ProductInsert[] products)
        {
            foreach (KeyValuePair<int,Zone> z in Zones)
            {
                foreach (BaseDesigner.Drawing.ProductInsert p in products)
                {
                    if (z.Value.DrawingID == drawingID && z.Value.ContainedProducts.ContainsKey(p.ID))
                    {
                        z.Value.ContainedProducts.Remove(p.ID);
                    }
                }
            }
        }

        /// <summary>
        /// The name depends only on the current zone count, not on the labels already in use.
        /// </summary>
        public string NextDefaultZoneName()
        {
            return "Zone " + StringHelper.ConvertInttoAlpha(Zones.Count() + 1);
        }

        /// <summary>
        /// Entities other than ProductInsert are ignored. The ID is removed from every zone on that
        /// drawing that holds it.
        /// </summary>
        public void ProductRemoved(BaseDesigner.Drawing.Entity prod, int drawingID)
        {
            if (prod is BaseDesigner.Drawing.ProductInsert)
            {
                foreach (Zone z in Zones.Values)
                {
                    if (z.DrawingID == drawingID && z.ContainedProducts.ContainsKey(prod.ID))
                    {
                        z.ContainedProducts.Remove(prod.ID);
                    }
                }
            }
        }

        public void ProductsRemoved(IList<BaseDesigner.Drawing.Entity> products, int drawingID)
        {
            foreach (BaseDesigner.Drawing.Entity prod in products)
            {
                if (prod is BaseDesigner.Drawing.ProductInsert)
                {
                    foreach (Zone z in Zones.Values)
                    {
                        if (z.DrawingID == drawingID && z.ContainedProducts.ContainsKey(prod.ID))
                        {
                            z.ContainedProducts.Remove(prod.ID);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Seed for IDManager: the largest zone key, but never below 1. An empty dictionary gives
        /// 1.
        /// </summary>
        protected int GetHighestID()
        {
            if (Zones.Count > 0)
            {
                int max = Zones.Keys.Max();
                if (max < 1)
                    return 1;
                return max;
            }
            return 1;
        }
        /// <summary>
        /// Loaded zones hold deserialized copies of products. Each one is replaced with the live
        /// ProductInsert that has the same ID in the designer's entity manager. IDs with no
        /// matching product keep their old value. designer must not be null.
        /// </summary>
        public void UpdateProductInsertReferences(BaseDesigner.BaseDesigner designer)
        {
            //Zones
            foreach (Zone z in Zones.Values)
            {
                if (z.DrawingID == designer.DesignerID)
                {
                    if (z.ContainedProducts != null && z.ContainedProducts.Count > 0)
                    {
                        // The keys are copied into an array first, because assigning into the
                        // dictionary while enumerating its Keys would break the enumeration.
                        int[] keys = z.ContainedProducts.Keys.ToArray();
                        for (int i = 0; i < keys.Length; i++)
                        {
                            BaseDesigner.Drawing.Entity prod = designer.designManager.Entities.GetEntity(keys[i]);
                            if (prod != null && prod is BaseDesigner.Drawing.ProductInsert)
                            {
                                z.ContainedProducts[keys[i]] = (BaseDesigner.Drawing.ProductInsert)prod;
                            }
                        }
                    }
                }
            }
        }
        //Protobuf serializatiion stuff
        public static int CurrentVersion = 1;
        /// <summary>
        /// A null model falls back to RuntimeTypeModel.Default. The version argument does not pick
        /// a layout here; MetaInfoVersion1 is applied in every case.
        /// </summary>
        public static RuntimeTypeModel DefineZoneManagerMetaInfo(RuntimeTypeModel model, int version)
        {
            //Define meta information for zone serialization
            if (model == null)
                model = RuntimeTypeModel.Default;

            model = MetaInfoVersion1(model);
            return model;
        }

        public static RuntimeTypeModel MetaInfoVersion1(RuntimeTypeModel model)
        {
            // Both types are registered only when Zone is not yet in the model, so repeated saves
            // and loads share one definition.
            if (!model.IsDefined(typeof(BaseDesigner.Information.Zone))) //Don't re-serialize if redefining (may contain references)
            {
                MetaType zontag;
                // applyDefaultBehaviour false means only the members added below are written.
                // project and idManager are not saved; idManager is rebuilt by OnDeserialized.
                zontag = model.Add(typeof(ZoneController), applyDefaultBehaviour: false);
                zontag.Add(1, "Zones");
                zontag.Add(2, "Groups");
                // The fourth callback slot is after-deserialize, which ties OnDeserialized to
                // loading.
                zontag.SetCallbacks(null, null, null, "OnDeserialized");
                MetaType zone;
                zone = model.Add(typeof(BaseDesigner.Information.Zone), false);
                // These numbers are the protobuf wire tags. Changing or reusing one stops existing
                // saved data from reading back into the same members.
                zone.Add(1, "ID");
                zone.Add(2, "Label");
                zone.Add(3, "GroupID");
                zone.Add(4, "Description");
                zone.Add(5, "ContainedProducts");
                zone.Add(6, "DrawingID");
                zone.Add(7, "HightlightColor");
                zone.Add(8, "UserLoadDescription");
                zone.Add(9, "UserLoadOverride");
                zone.Add(10, "OutlineIDs");
            }

            return model;
        }

        public byte[] ToByteArray()
        {
            //Get/define meta-information
            RuntimeTypeModel model = DefineZoneManagerMetaInfo(null, CurrentVersion);
            using (MemoryStream ms = new MemoryStream())
            {
                try
                {
                    // Serializes this controller through the shared model built above.
                    model.Serialize(ms, this);
                }
                catch (Exception)
                {
                    throw;
                }
                // If serialization throws, the error reaches the caller and no bytes are returned.
                return ms.ToArray(); //Return data
            }
        }

        public void SerializeToFile(string path)
        {
            // Overwrites any existing file at path with the serialized bytes.
            File.WriteAllBytes(path, this.ToByteArray());
        }

        /// <summary>
        /// existing lets a caller supply its own model; otherwise the default model is used. Any
        /// failure returns null instead of throwing. The result has a null project and still holds
        /// copied products until SetZoneList or UpdateProductInsertReferences binds them.
        /// </summary>
        public static ZoneController byteToObject(byte[] arr, int version, RuntimeTypeModel existing = null)
        {
            RuntimeTypeModel model = DefineZoneManagerMetaInfo(existing, version);
            using (MemoryStream ms = new MemoryStream(arr))
            {
                try
                {
                    //deserialize.
                    return (ZoneController)model.Deserialize(ms, new ZoneController(), typeof(ZoneController));
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }
    }
}
