using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.AccessControl;

using ProtoBuf;
using ProtoBuf.Meta;
using IXRARIX.Common;


namespace IXRARIX.Project
{
    public class ScheduleSettings
    {

        public ProductManager.SortingType Grouping;

        public List<int> IncludedDesigns;

        public bool IncludeControls;
        public bool IncludeLuminaires;
        public bool IncludeWires;

        public ScheduleSettings()
        {
            this.Grouping = ProductManager.SortingType.ByProduct;
            this.IncludeControls = true;
        }


    }

    public class FavoritesManager
    {

        Dictionary<string, ProductManager> userFavorites;

        public Project project;

        public FavoritesManager(Project project)
        {
            this.project = project;
        }

        public Dictionary<string, ProductManager> UserFavorties
        {
            get { return userFavorites; }
        }

        public string[] GetGroups()
        {
            return this.userFavorites.Keys.OrderBy(x => x).ToArray();
        }

        public string AddSchedule(string name, ProductManager pm)
        {
            if (pm != null)
            {
            
                pm.RemoveProductTypeFromSchedule(IXRARIX.BaseDesigner.Information.Product.ObjectType.Wire);
                
                if(this.userFavorites == null)
                {
                    userFavorites = new Dictionary<string, ProductManager>();
                }

                if (userFavorites.ContainsKey(name) == false)
                {
                    userFavorites[name] = pm;
                    return name;
                }

                int i = 1;
                while (userFavorites.ContainsKey(name + "_" + i)==true)
                {
                    i++;
                }

                userFavorites[name + "_" + i] = pm;
                return name + "_" + i;
            }

            return null;
        }

        public void ReplaceSchedule(string name, ProductManager pm)
        {
            if (pm != null)
            {
                if(userFavorites.ContainsKey(name))
                {
                    userFavorites[name] = pm;
                }   
            }
        }

        public void RemoveFavorite(string group, IXRARIX.BaseDesigner.Information.Product prod)
        {
            if(this.userFavorites.ContainsKey(group))
            {
                this.userFavorites[group].RemoveProductFromSchedule(prod);
                this.SaveFavorites();
            }
        }

        public bool AddFavorite(string group, IXRARIX.BaseDesigner.Information.Product prod)
        {
            if(this.userFavorites.ContainsKey(group) && prod!=null && prod.Type!= IXRARIX.BaseDesigner.Information.Product.ObjectType.Wire)
            {
                if(this.userFavorites[group].GetProductByCatalog(prod.Catalog) == null)
                {
                    this.userFavorites[group].SetProject(project);
                    IXRARIX.BaseDesigner.Information.Product p  = this.userFavorites[group].AddNewScheduleItem(prod,this.GetNextID());
                    
                    // copy symbols
                    if (prod.Model2D != null && prod.Model2D.Symbol != null)
                    {
                        p.Model2D = (IXRARIX.BaseDesigner.Drawing.BlockDefinition)prod.Model2D.DeepCopy();
                    }

                    if (prod.RiserModel != null && prod.RiserModel.Symbol != null)
                    {
                        p.RiserModel = (IXRARIX.BaseDesigner.Drawing.BlockDefinition)prod.RiserModel.DeepCopy();
                    }

                    return true;
                }
            }

            return false;
        }

        public bool RemoveGroup(string group)
        {
            if (this.userFavorites.ContainsKey(group))
            {
                this.userFavorites.Remove(group);
                this.SaveFavorites();
                return true;
            }
            return false;
        }

        public bool SortGroup(string group)
        {
            if (this.userFavorites.ContainsKey(group))
            {
                this.userFavorites[group].SortScheduleCatalogAtoZ();
                return true;
            }
            return false;
        }

        // return the new group name
        public string RenameGroup(string oldName, string newName)
        {
			newName = StringHelper.SanitizeFileNameString(newName);

            if (this.userFavorites.ContainsKey(oldName) && this.userFavorites.ContainsKey(newName)==false && newName.Length>1)
            {
                ProductManager pm = this.userFavorites[oldName];
                this.userFavorites.Remove(oldName);
                this.userFavorites[newName] = pm;
                return newName;
            }

            return null;
        }


        public void SaveFavorites()
        {
            try
            {
                string appPath = this.project.Properties.CommonApplicationPath + "UserFavorites\\";
                string error = "";

                FileIO.RemoveDirectorySecurity(appPath);
                FileIO.DeleteEntireDirectory(appPath, false, ref error);


                String[] groups = this.userFavorites.Keys.ToArray();
                foreach (string group in groups)
                {
                    String groupPath = appPath + "\\" + group + "\\";
                    if(FileIO.CreateAndValidateDirectory(groupPath))
                    {
                        if (System.IO.File.Exists(groupPath + "\\products\\products.bin") == false)
                        {
                            this.userFavorites[group].Save(groupPath);
                        }
                        else
                        {
                            throw new Exception("favorite save file could not be overwritten and may be in use - "+error);
                        }
                        
                    }
                }
            }catch(Exception ex)
            {
                project.UI.HandleError("Unable to save favorites", ex, "Favorites Manager");
            }
            
        }

        public void ExportFavorites(string filelocation)
        {
            string appPath = this.project.Properties.CommonApplicationPath + "UserFavorites\\";
            ICSharpCode.SharpZipLib.Zip.FastZip fz = new ICSharpCode.SharpZipLib.Zip.FastZip();
            fz.CreateZip(filelocation, appPath, true, @"-\.zip$");
        }

        public void ImportFavorites(string filelocation)
        {
            if(System.IO.File.Exists(filelocation)==true)
            {
                string appPath = this.project.Properties.CommonApplicationPath + "UserFavorites\\";
                string error = "";
                FileIO.DeleteEntireDirectory(appPath, false, ref error);


                ICSharpCode.SharpZipLib.Zip.FastZip fz = new ICSharpCode.SharpZipLib.Zip.FastZip();

                fz.ExtractZip(filelocation, appPath, @"-\.zip$");

                RuntimeTypeModel model = ProductManager.DefineProductMetaInfo(RuntimeTypeModel.Default, ProductManager.CurrentVersion);
                OpenFavorites(model);
            }
        }

        // for importing/reopening the favorites
        public void OpenFavorites(RuntimeTypeModel existingModel)
        {
            //Initial Open
            this.userFavorites = new Dictionary<string, ProductManager>();
            string appPath = this.project.Properties.CommonApplicationPath + "UserFavorites\\";
            if (System.IO.Directory.Exists(appPath) == true)
            {
                System.IO.DirectoryInfo d = new System.IO.DirectoryInfo(appPath);

                // Inspect files available in the locations
                foreach (System.IO.DirectoryInfo di in d.GetDirectories())
                {
                    string path = di.FullName + "\\products\\products.bin";

                    if (System.IO.File.Exists(path) == true)
                    {
                        ProductManager p = new ProductManager(this.project);
                        p = ProtobufHelper<ProductManager>.FileToObject(path, existingModel);

                        if (p != null)
                        {
                            p.SetProject(this.project);
                            this.userFavorites[di.Name] = p;
                            p.RemoveProductTypeFromSchedule(IXRARIX.BaseDesigner.Information.Product.ObjectType.Wire);
                        }
                    }

                }
            }

            // PASS 2 - handle cases where the IDS conflict
            if(this.IDsNeedFixing()==true)
            {
                Dictionary<string, ProductManager> fixedFavorites = new Dictionary<string, ProductManager>();
                int nextId = 1;
                foreach(string key in this.userFavorites.Keys)
                {
                    IXRARIX.BaseDesigner.Information.Product[] tempProds = this.userFavorites[key].GetSchedule(null);

                    ProductManager pm = new ProductManager(this.project);
                    pm.RemoveProductTypeFromSchedule(IXRARIX.BaseDesigner.Information.Product.ObjectType.Wire);
                    fixedFavorites[key] = pm;

                    foreach (IXRARIX.BaseDesigner.Information.Product p in tempProds)
                    {
                        pm.AddNewScheduleItem(p, nextId);

                        nextId++;
                    }
                }

                this.userFavorites = fixedFavorites;
            }
        }

        private Boolean IDsNeedFixing()
        {
            List<int> ids = this.GetAllIDS();

            ids.Sort();

            for(int i =0; i<ids.Count()-1;i++)
            {
                if(ids[i+1]==ids[i])
                {
                    return true;
                }
            }

            return false;
        }


        private List<int> GetAllIDS()
        {
            List<int> ids = new List<int>();
            foreach(ProductManager pm in this.userFavorites.Values)
            {
                ids.AddRange(this.GetUsedIDs(pm));
            }
            return ids;
        }

        private int GetNextID()
        {
            List<int> ids = this.GetAllIDS();
            ids.Sort();

            if(ids.Count()==0 || (ids.Count()>0 && ids[0]!=1))
            {
                return 1;
            }

            int i = 2;
            for(int j = 1; j<ids.Count();j++)
            {
                if(ids[j]>i)
                {
                    return i;
                }
                i++;
            }

            return i;
        }

        /// <summary>
        /// get all used product ids, returned product IDs are sorted
        /// </summary>
        /// <param name="mgr"></param>
        /// <returns></returns>
        private int[] GetUsedIDs(ProductManager mgr)
        {
            List<int> ids = new List<int>();

            IXRARIX.BaseDesigner.Information.Product[] prods = mgr.GetSchedule(null);

            foreach (IXRARIX.BaseDesigner.Information.Product p in prods)
            {
                ids.Add(p.ID);
            }

            ids.Sort();

            return ids.ToArray();
        }

        


        /// <summary>
        /// Search the entire list of favorites for a given catalog name, returns an empty list if no matches are found
        /// </summary>
        /// <param name="search"></param>
        /// <returns></returns>
        public List<IXRARIX.BaseDesigner.Information.Product> SearchFavorites(String search)
        {
            List<IXRARIX.BaseDesigner.Information.Product> prods = new List<IXRARIX.BaseDesigner.Information.Product>();
            foreach(ProductManager pm in this.userFavorites.Values)
            {
                prods.AddRange(pm.SearchProductsByCatalog(search));
            }
            return prods;
        }
    }




    // make sure to store the panel schedules with the drawing ids and entities, not design manager class 
    public class PanelManager
    {
        private Dictionary<int, Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo>> lookup;

        public Project project;

        // used by proto
        private PanelManager()
        {
            this.lookup =  new Dictionary<int, Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo>>();
        }

        public PanelManager(Project project) 
        {
            this.lookup =  new Dictionary<int, Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo>>();
            this.project = project;
        }

        public void SetProjectReference(Project project)
        {
            this.project = project;
        }

        public bool HasPanelSchedule(int drawing, int entity)
        {
            if (lookup.ContainsKey(drawing))
            {
                if (lookup[drawing].ContainsKey(entity))
                {
                    return true;
                }
            }

            return false;
        }

        public bool HasOrCanHasPanelSchedule(int drawing, IXRARIX.BaseDesigner.Drawing.ProductInsert insert)
        {
            if(HasPanelSchedule(drawing,insert.ID)==true)
            {
                return true;
            }

            IXRARIX.BaseDesigner.Information.Product p = this.project.ProductSchedule.GetProduct(insert.ProductID);
            if (p != null)
            {
                // try to see if the Product Schedule has a definition for the given manuf/catalog
                IXRARIX.BaseDesigner.Products.PanelProperties pp = p.GetProperty<IXRARIX.BaseDesigner.Products.PanelProperties>();

                if(pp != null)
                {
                    return true;
                }
            }

            return false;
        }

        public IXRARIX.BaseDesigner.Information.PanelScheduleInfo GetPanelSchedule(int drawing, int entity)
        {
            if(HasPanelSchedule(drawing,entity)==true)
            {
                return this.lookup[drawing][entity];
            }

            return null;
        }

        public Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo> GetDrawingPanelSchedules(int drawing)
        {
            if(this.lookup.ContainsKey(drawing)==true)
            {
                return this.lookup[drawing];
            }

            return null;
        }

        public IXRARIX.BaseDesigner.Information.PanelScheduleInfo AddPanelSchedule(int drawing, int entity, IXRARIX.BaseDesigner.Information.PanelScheduleInfo info)
        {
            if(this.lookup.ContainsKey(drawing)==false)
            {
                this.lookup[drawing] = new Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo>();
            }

            // overwrite on purpose
            this.lookup[drawing][entity] = info;

            return info;
        }

         public IXRARIX.BaseDesigner.Information.Product GetPanelEntityProductDefinition(int drawing, int entity)
        {
            BaseDesigner.BaseDesigner drm = this.project.GetDrawing(drawing);
            if(drm!=null)
            {
                IXRARIX.BaseDesigner.Drawing.Entity panelEntity = drm.designManager.Entities.GetEntity(entity);

                if(panelEntity!=null && panelEntity is IXRARIX.BaseDesigner.Drawing.ProductInsert)
                {
                    IXRARIX.BaseDesigner.Drawing.ProductInsert insert = (IXRARIX.BaseDesigner.Drawing.ProductInsert)panelEntity;
                    return this.project.ProductSchedule.GetProduct(insert.ProductID);
                }
            }

            return null;
            
        }

        /// <summary>
        /// copy the panel schedules from one drawing to a new drawing
        /// </summary>
        /// <param name="sourceDrawing"></param>
        /// <param name="copyDrawing"></param>
        public void CopyDrawingPanels(int sourceDrawing, int copyDrawing)
        {
            Dictionary<int, IXRARIX.BaseDesigner.Information.PanelScheduleInfo> src = this.GetDrawingPanelSchedules(sourceDrawing);
            if(src!=null)
            {
                foreach(int entID in src.Keys)
                {
                    this.AddPanelSchedule(copyDrawing, entID, src[entID].DeepCopy());
                }
            }
        }

        public bool RemovePanelSchedule(int drawing, int entity)
        {
            if (HasPanelSchedule(drawing, entity) == true)
            {
                this.lookup[drawing].Remove(entity);
                return true;
            }

            return false;
        }

        public void UpdateLookup()
        {
            List<BaseDesigner.BaseDesigner> drms = project.GetLayoutDesigners();

            List<int> drmsMissingDrms = new List<int>();

            List<KeyValuePair<int, int>> drmsMissingEntities = new List<KeyValuePair<int, int>>();

            foreach(int drmKey in this.lookup.Keys)
            {
                BaseDesigner.BaseDesigner match = drms.Where(x => x.DesignerID == drmKey).FirstOrDefault();
                if (match == null)
                {
                    drmsMissingDrms.Add(drmKey);
                } else
                {
                    foreach(int ent in this.lookup[drmKey].Keys)
                    {
                        if(match.designManager.Entities.GetEntity(ent)==null)
                        {
                            drmsMissingEntities.Add(new KeyValuePair<int, int>(match.DesignerID, ent));
                        }
                    }
                }
            }

            foreach(int id in drmsMissingDrms)
            {
                this.lookup.Remove(id);
            }

            foreach(var v in drmsMissingEntities)
            {
                this.lookup[v.Key].Remove(v.Value);
            }
        }

        public static IXRARIX.BaseDesigner.Information.PanelScheduleInfo CreateInfoBasedOnCatalog(string catalog, string manufacturer)
        {
            string cat = catalog.ToLower();
            string brand = manufacturer.ToLower();

            // relay panel

            if (brand == "nlight" || brand == "sensor switch")
            {
                if(cat.StartsWith("arp"))
                {
                    IXRARIX.BaseDesigner.Information.PanelScheduleInfo relayPanel = new IXRARIX.BaseDesigner.Information.PanelScheduleInfo(false);
                    relayPanel.CreateRelayPanel(16, false, catalog);
                    return relayPanel;
                }
            }

            // fresco
            else if (brand == "fresco")
            {

                int relaycount = 8;

                if (cat.StartsWith("lmps"))
                {
                    relaycount = 3;
                }
                else if (cat.StartsWith("lmpm"))
                {
                    relaycount = 6;
                }
                else if (cat.StartsWith("lmpl"))
                {
                    relaycount = 9;
                }

                IXRARIX.BaseDesigner.Information.PanelScheduleInfo group = new IXRARIX.BaseDesigner.Information.PanelScheduleInfo(true);
                group.CreateGroupPanel(relaycount, catalog);
                return group;

            }

            return null;
        }

        public static void SetMaxVAByCatalog(string catalog, ref IXRARIX.BaseDesigner.Information.PanelScheduleInfo.RelayGroup group)
        {
            string cat = catalog.ToLower();
            string gcat = group.Catalog.ToLowerInvariant();

            int relaymax = 0;
            int maxva = 0;

            if (cat.StartsWith("lmp"))
            {

                if (cat.Contains("ft"))
                {
                    if(gcat == "lm4a" || gcat == "lm4d")
                    {
                        // 4A or 4D versions of fresco w/fresco ft 
                        relaymax = 960;
                        maxva = 1920;
                    } else
                    {
                        // 16a or 16d of fresco w/fresco ft
                        relaymax = 1920;
                        maxva = 7680;
                    }
                    
                }
                else if (cat.Contains("4ml") || cat.Contains("3ml"))
                {

                    if(gcat == "lm4a" || gcat== "lm4d")
                    {
                        relaymax = 960;
                    } else
                    {
                        relaymax = 1920;
                    }

                    maxva = 1920;
                }
            }

            if(relaymax>0)
            {
                // by default VAMAX is dictated by MAXVA & RELAYCOUNT. Things like nlight panels don't care about the structure of your relay VA/amps
                // fresco relays are structued by the full group max va so need to restrict the va of the relays in a row, making the max va for each relay evenly split
                foreach (var row in group.Rows)
                {
                    row.VAMax = relaymax;
                }
            }

            if(maxva>0)
            {
                group.MaxVA = maxva;
            }
        }
    }


    /// <summary>
    /// Static class to simplify all of the protobuf functions/procedures/stuff
    /// </summary>
    public static class ProtobufHelper<T> where T : new()
    {
        public static byte[] ToByteArray(T thing, RuntimeTypeModel model)
        {
            using (var ms = new System.IO.MemoryStream())
            {
            #if DEBUG
                model.Serialize(ms, thing);
            #else
                try{
                    model.Serialize(ms, thing);
                } catch (Exception ex)
                {
                    throw;
                }
            #endif
                return ms.ToArray();
            }
        }

        public static void SerializeToFile(string path, T thing, RuntimeTypeModel model)
        {
            System.IO.File.WriteAllBytes(path, ProtobufHelper<T>.ToByteArray(thing, model));
        }

        public static T ByteToObject(byte[] arr, RuntimeTypeModel model)
        {
            using (var ms = new System.IO.MemoryStream(arr))
            {
                return (T)model.Deserialize(ms, new T(), typeof(T));
            }
        }


        public static T FileToObject(String filePath, RuntimeTypeModel model)
        {
            if (System.IO.File.Exists(filePath) == true)
            {
                return ProtobufHelper<T>.ByteToObject(System.IO.File.ReadAllBytes(filePath), model);
            }
            return default(T);
        }

        public static T ProtoDeepCopy(T thing, RuntimeTypeModel model)
        {
            return ProtobufHelper<T>.ByteToObject(ProtobufHelper<T>.ToByteArray(thing, model), model);
        }

    }
}
