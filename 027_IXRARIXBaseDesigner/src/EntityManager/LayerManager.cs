using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

using IXRARIX.Common;
using IXRARIX.BaseDesigner.Drawing;
using ProtoBuf;
using ProtoBuf.Meta;

namespace IXRARIX.BaseDesigner.EntityManager
{
    /// <summary>
    /// LayerManager holds the layer hierarchy and can be serialized to and from a byte array.
    /// </summary>
    public class LayerManager
    {
        /// <summary>
        /// This will be created once we've either deserialized something or we want
        /// to start adding new layers.  
        /// </summary>
        private IDManager IdentityManager;

        /// <summary>
        /// This is the hierarchy for layers.
        /// </summary>
        private List<Layer> Layers;

        /// <summary>
        /// As we need to lookup layers, we can use this dictionary which is created at
        /// deserialization and anytime we need to look for a layer, we will add it to that
        /// dictionary
        /// </summary>
        private Dictionary<int, Layer> lookUp;

        /// <summary>
        /// Holds the time of the last lookup rebuild, used to decide when the cache is stale.
        /// </summary>
        private DateTime LastLayerLookUp;

        /// <summary>
        /// This call must exist and must be parameterless.
        /// </summary>
        public LayerManager()
        {
            Layers = new List<Layer>();
            lookUp = new Dictionary<int, Layer>();
            // With a seed of 100 the first ID handed out is 101, which keeps generated IDs above
            // the SystemLayers enum values 0 to 9.
            IdentityManager = new IDManager(100);//id initalized to 0, 100 and above is reserved for system layers
        }

        /// <summary>
        /// This seeds the layer manager with the full system layer hierarchy.
        /// </summary>
        public void CreateSampleLayers()
        {
            //Remove all the current Layers
            Layers.Clear();

            //Reset the ID Manager
            this.IdentityManager = new IDManager(100); // 100 is reserved for system layers

            //These are the 'default' system layers of the application's design area... Outlining uses 0,1,2,3
            Layer s = new Layer(this.IdentityManager.GetNewID(), "System Layers", Color.Black, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            // System layers use their enum value as the ID, while the root "System Layers" takes a
            // generated ID of 101.
            s.AddChild(new Layer((int)SystemLayers.Background, "Background", Color.DarkGray, Layer.ColorModes.ByEntity, Layer.Modes.Editable));
            s.AddChild(new Layer((int)SystemLayers.PDFimg, "PDF/Image", Color.DarkGray, Layer.ColorModes.ByEntity, Layer.Modes.Editable));
            Layer s_Lum = new Layer((int)SystemLayers.Products, "Products", Color.FromArgb(51, 122, 183), Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            Layer s_Lum_Luminaires = new Layer((int)SystemLayers.Products_Luminaires, "Luminaires", Color.FromArgb(51, 122, 183), Layer.ColorModes.ByLayer, Layer.Modes.ByLayer);
            s_Lum.AddChild(s_Lum_Luminaires);
            Layer s_Lum_Controls = new Layer((int)SystemLayers.Products_Controls, "Controls", Color.FromArgb(70, 184, 218), Layer.ColorModes.ByLayer, Layer.Modes.ByLayer);
            s_Lum.AddChild(s_Lum_Controls);
            s.AddChild(s_Lum);
            s.AddChild(new Layer((int)SystemLayers.Connections, "Connections", Color.FromArgb(76, 174, 76), Layer.ColorModes.ByEntity, Layer.Modes.ByLayer));
            s.AddChild(new Layer((int)SystemLayers.Rooms, "Rooms", Color.Black, Layer.ColorModes.ByEntity, Layer.Modes.Editable));
            s.AddChild(new Layer((int)SystemLayers.Zones, "Zones", Color.Black, Layer.ColorModes.ByEntity, Layer.Modes.Editable));

            //Add it to the Layer List
            Layers.Add(s);
        }

        /// <summary>
        /// This seeds the entity manager with the 'small' area at the bottom of a project which allows
        /// the user to choose how to align the viewport with the paper.
        /// </summary>
        public void CreatePrintLayers()
        {
            //Remove all the current Layers
            Layers.Clear();

            //Reset the ID Manager
            this.IdentityManager = new IDManager(100); // 100 is reserved for system layers
            
            //Experimental , this may be useful for the Page Setup.  For now we can begin in printmode with some predefined layers.
            Layer s = new Layer(this.IdentityManager.GetNewID(), "System Layers", Color.Black, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            s.AddChild(new Layer((int)SystemLayers.Background, "Background", Color.DarkGray, Layer.ColorModes.ByEntity, Layer.Modes.Editable));
            // The paper layer is locked, so GetColorOverride always paints its entities gray.
            s.AddChild(new Layer((int)SystemLayers.PrintPaper, "Paper", null, Layer.ColorModes.ByLayer, Layer.Modes.Locked));

            Layers.Add(s);
        }

        /// <summary>
        /// Call non-parameterized constructor and hook up.
        /// 1) Deserialize loaded this way... we must init things manually
        /// 2) Hook up parents to children
        /// </summary>
        [ProtoAfterDeserialization]
        protected void OnDeserialized()
        {
            //Hook up the ID Manager... The deserialized items will still have the IDs they used
            //previously, so anything new will need to have a unique ID and also be merged into the horder...
            this.IdentityManager = new IDManager(this.GetHighestID());

            // The lookup is rebuilt from the deserialized tree, because the dictionary itself is
            // not restored by deserialization.
            RebuildLookUp();
        }

        /// <summary>
        /// This is a stichup for ConnectorLayerMerge.  Merged layers from the connector are added directly to
        /// the parent (children of system layers). To hook that up in a simple way, we can replace it complete with the 
        /// merged layers.
        /// </summary>
        /// <param name="layerMgr"></param>
        public void SetLayers(LayerManager layerMgr)
        {
            // This shares the other manager's list rather than copying it, so later changes show
            // up in both managers. The lookup is rebuilt from the new list.
            this.Layers = layerMgr.Layers;
            RebuildLookUp();

            //This ensures that we have a unique ID for each added layer... 
            this.IdentityManager = new IDManager(this.GetHighestID());
        }

        /// <summary>
        /// ActiveLayer is the Layer which is currently being edited/worked on.  Either we have to have something
        /// sitting on Layer 0 (Editable and will be wiped out).. But I think that when we've finished a 'sample'
        /// design, what system layers we have, will go into place and the Active Layer will be set to some
        /// user layer created.
        /// </summary>
        public Layer ActiveLayer { get; set; }

        private void RebuildLookUp()
        {
            this.lookUp = new Dictionary<int, Layer>();
            // BuildLookUp also stamps LastLayerLookUp, which restarts the staleness window.
            BuildLookUp(Layers);
        }

        /// <summary>
        /// Rebuild the lookup if it is empty or older than the given age.
        /// </summary>
        /// <param name="milliseconds"></param>
        public void GetRecentLayerLookup(int milliseconds)
        {
            // if we have no lookups... go fetch
            if (lookUp == null || lookUp.Count == 0)
            {
                RebuildLookUp();
            }
            // if we have a recent lookup... no harm...
            else if ((int)(DateTime.Now - LastLayerLookUp).TotalMilliseconds > milliseconds)
            {
                RebuildLookUp();
            }
        }

        /// <summary>
        /// Recursively build the lookup dictionary.
        /// </summary>
        /// <param name="layers"></param>
        private void BuildLookUp(List<Layer> layers)
        {
            if (layers != null)
            {
                foreach (Layer l in layers)
                {
                    // An indexer assignment is used so that a duplicate ID keeps the last layer
                    // seen instead of throwing.
                    lookUp[l.ID] = l;
                    if (l.HasChildren)
                    {
                        BuildLookUp(l.GetChildren);
                    }
                }
            }
            LastLayerLookUp = DateTime.Now;
        }

        public Layer QuickFindLayer(int id)
        {
            // The cache may be up to 60 seconds stale, so a layer added without updating lookUp
            // can be missed until the next rebuild.
            GetRecentLayerLookup(60000);
            Layer found = null;
            if (lookUp != null && lookUp.TryGetValue(id, out found)) return found;
            return null;
        }

        public Layer FindLayer(int id, List<Layer> subLayers = null)
        {
            if (subLayers == null) subLayers = this.Layers;
            if (subLayers != null)
            {
                foreach (Layer l in subLayers)
                {
                    if (l.ID == id)
                    {
                        return l;
                    }
                    else
                    {
                        // The search is depth-first, so a duplicate ID returns the first match in
                        // tree order.
                        Layer ll = FindLayer(id, l.GetChildren);
                        if (ll != null) return ll;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// FindLayer by name
        /// </summary>
        /// <param name="name">name</param>
        /// <param name="subLayers">This is for internal Recursion only.  Do not use.</param>
        /// <returns>The Layer, or null if none is found</returns>
        public Layer FindLayer(string name, List<Layer> subLayers = null)
        {
            if (subLayers == null) subLayers = this.Layers;
            if (subLayers != null)
            {
                foreach (Layer l in subLayers)
                {
                    if (l.Name == name)
                    {
                        return l;
                    }
                    else
                    {
                        Layer ll = FindLayer(name, l.GetChildren);
                        if (ll != null)
                        {
                            // Only layers found below the top level are cached here. Top-level
                            // matches are returned without being cached.
                            lookUp[ll.ID] = ll;
                            return ll;
                        }
                    }
                }
            }
            return null;
        }

        public void ClearAddedLayers()
        {
            if (Layers.Count > 1)
            {
                while (Layers.Count > 1)
                {
                    // The list shrinks on each successful removal. A system layer at the end is
                    // never removed, so this loop would never end on one.
                    this.RemoveLayer(Layers[Layers.Count - 1]);//Always get the last layer no matter how many times we loop.
                }
            }
        }

        public Layer[] GetLayers
        {
            get { return Layers.ToArray(); }
        }

        /// <summary>
        /// Remove Layer by reference
        /// </summary>
        /// <param name="remove"></param>
        /// <returns>Layer removed.. or null if invalid.</returns>
        public Layer RemoveLayer(Layer remove)
        {
            // The layer is looked up by ID, so a different instance with the same ID is what gets
            // removed.
            Layer zapped = FindLayer(remove.ID);
            if (zapped != null && zapped.IsSystemLayer == false)
            {
                // This only removes the layer from the top-level list. A nested layer is detached
                // through its parent below.
                Layers.Remove(zapped);

                if (zapped.Parent != null)
                {
                    zapped.Parent.RemoveChild(zapped);
                }

                // Only this layer's ID is removed from the cache. Its children's entries stay
                // until the next rebuild.
                lookUp.Remove(zapped.ID);

                return zapped;
            }
            return null;
        }

        /// <summary>
        /// Add new layer, no color and by layer by default
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public Layer AddLayer(string name)
        {
            int ID = IdentityManager.GetNewID();
            // A top-level layer with no colour that takes its colour from itself. GetColorOverride
            // will therefore return its null colour.
            Layer el = new Layer(ID, name, null, Layer.ColorModes.ByLayer, Layer.Modes.Editable, false);
            
            Layers.Add(el);
            lookUp[ID] = el;

            return el;
        }

        public Layer AddLayer(string name, Color color, Layer.ColorModes colorMode, Layer.Modes layerMode, Layer parent = null)
        {
            int ID = IdentityManager.GetNewID();
            Layer el = new Layer(ID, name, color, colorMode, layerMode, false);
            if (parent != null) parent.AddChild(el);
            else Layers.Add(el);
            // The new layer is cached right away, so quick lookups find it without a rebuild.
            lookUp[ID] = el;

            return el;
        }

        /// <summary>
        /// This is a layer which was added in the Layer Manager and then hooked up to the system
        /// layers via the Resolve... this will merge in a layer, already completely created with all the ID's
        /// in a harmonized manner.. 
        /// </summary>
        /// <param name="add">Kid is the layer to add</param>
        /// <param name="parent">Dad will be null if this is a top level guy and otherwise it will be the parent</param>
        public void MergeLayer(Layer add, Layer parent = null)
        {
            if (parent != null)
            {
                // The layer is attached as is, with its existing ID and children. It is not added
                // to the lookup or checked against the ID manager.
                parent.AddChild(add);
            }
            else // top level layer... 
            {
                Layers.Add(add);
            }
        }


        /// <summary>
        /// This is for Cable Bridge Layer, in thinking this through, we should have a way to add some
        /// default sublayers to certain system layers.
        /// </summary>
        /// <returns>The Bridge Runs layer added under the Connections layer, or null if there is no
        /// Connections layer.</returns>
        public Layer AddBridgeLayer()
        {
            // The fixed BridgeRuns ID is used, so calling this twice adds two layers with the same
            // ID.
            int id = (int)SystemLayers.BridgeRuns;
            Layer bridgeLayer = new Layer(id, "Bridge Runs", null, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            Layer parent = GetLayer((int)SystemLayers.Connections);
            if (parent != null)
            {
                parent.AddChild(bridgeLayer);
                return bridgeLayer;
            }

            // This is reached only when there is no Connections layer. The detached layer is then
            // cached even though null is returned.
            lookUp[id] = bridgeLayer;
            return null;
        }

        public Layer AddConnectionChildLayer(string Name)
        {
            // A generated ID is used here, unlike AddBridgeLayer. The layer is not added to the
            // lookup.
            Layer newLayer = new Layer(this.IdentityManager.GetNewID(), Name, null, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            Layer parent = GetLayer((int)SystemLayers.Connections);
            if( parent != null )
            {
                parent.AddChild(newLayer);
                return newLayer;
            }
            return null;
        }

        /// <summary>
        /// Adds the PDF/Image layer as a child of the first top level layer.
        /// </summary>
        /// <returns>The PDF/Image layer that is added, or null if there is no top level layer.</returns>
        public Layer AddPDFimgLayer()
        {
            int id = (int)SystemLayers.PDFimg;
            Layer newGuy = new Layer(id, "PDF/Image", null, Layer.ColorModes.ByEntity, Layer.Modes.ByLayer);
            // Layers[0] throws when the list is empty instead of giving null, so the null branch
            // below only runs if a null entry was stored.
            Layer parent = Layers[0];
            if (parent != null)
            {
                parent.AddChild(newGuy);
                return newGuy;
            }

            lookUp[id] = newGuy;
            return null;
        }

        /// <summary>
        /// Get the color for an Entity based on the layer it is sitting on and supplied layerID
        /// </summary>
        /// <param name="layerID"></param>
        /// <returns></returns>
        public Color? GetColorOverride(int layerID)
        {
            Layer found = QuickFindLayer(layerID);
            if( found != null)
            {
                //determine what color to use... I don't think much more than this.
                if( found.Mode == Layer.Modes.Locked) return Color.Gray;
                // The result may be null if a by-layer layer has no colour set.
                if( found.ColorMode == Layer.ColorModes.ByLayer) return found.Color;
            }
            return null;
        }

        public bool GetVisibility(int layerID)
        {
            // An unknown ID counts as visible.
            Layer found = FindLayer(layerID);
            if (found != null && found.Mode == Layer.Modes.Hidden) return false;
            return true;
        }

        /// <summary>
        /// Increment through the Layer Modes of a given Layer by ID
        /// The most important part is that this returns the Layer that was operated on
        /// </summary>
        /// <param name="layerID"></param>
        /// <returns></returns>
        public Layer IncrementLayerMode(int layerID)
        {
            Layer l = FindLayer(layerID);
            // Cycles to the next mode in declaration order and wraps from the last back to the
            // first. This assumes the enum values run 0 to n-1 with no gaps.
            l.Mode = (Layer.Modes)(((int)l.Mode + 1) % Enum.GetNames(typeof(Layer.Modes)).Length);
            // Clearing the cache makes the next QuickFindLayer or GetLookup rebuild it.
            this.lookUp.Clear();
            return l;
        }

        public Layer SetLayerMode(int layerID, Layer.Modes mode)
        {
            // An unknown ID gives null here, so the following line throws NullReferenceException.
            Layer l = FindLayer(layerID);
            l.Mode = mode;
            this.lookUp.Clear();
            return l;
        }

        public Layer SetLayerName( int layerID, string text)
        {
            Layer l = FindLayer(layerID);
            l.Name = text;
            return l; 
        }

        public Color GetLayerColor(int layerID)
        {
            Layer l = FindLayer(layerID);
            return l.Color;
        }

        public Layer SetLayerColor( int layerID, Color clr)
        {
            Layer l = FindLayer(layerID);
            l.Color = clr;
            // Setting a colour also switches the layer to by-layer colouring, so the new colour
            // takes effect.
            l.ColorMode = Layer.ColorModes.ByLayer;
            this.lookUp.Clear();
            return l;
        }

        public Layer SetLayerColorByEntity(int layerID )
        {
            Layer l = FindLayer(layerID);
            l.ColorMode = Layer.ColorModes.ByEntity;
            this.lookUp.Clear();
            return l;
        }

        ///<summary>
        /// Get the parent layer of a drawn entity
        /// </summary>
        /// <param name="layerID"></param>
        /// <returns></returns>
        public Layer GetLayer(int layerID)
        {
            if (lookUp != null)
            {
                Layer found = null;
                // A cache miss falls back to a full tree search, but the result is not cached.
                if (lookUp.TryGetValue(layerID, out found)) return found;
            }
            return FindLayer(layerID);
        }

        protected int GetHighestID()
        {
            int maxID = 0;
            if (Layers != null)
            {
                foreach (Layer l in Layers)
                {
                    // Every top-level layer is also given parent links here, so this doubles as
                    // the parent fix-up after loading.
                    if (l.ID > maxID) maxID = l.ID;
                    GetMaxID(l, ref maxID);
                    // Parent links are filled in only where they are missing. Existing links are
                    // kept.
                    SetParent(l);
                }
            }
            return maxID;
        }

        /// <summary>
        /// Assign parents where we may have none and we can make some assumptions... 
        /// IE. A Revit Connector Import may have assigned the root of the Layers to another
        /// layer... 
        /// </summary>
        /// <param name="l"></param>
        protected void SetParent(Layer l)
        {
            foreach (Layer child in l.GetChildren)
            {
                if (child.Parent == null)
                {
                    child.Parent = l;
                }

                if (child.HasChildren)
                {
                    SetParent(child);
                }
            }
        }

        protected void GetMaxID(Layer l, ref int maxID)
        {
            foreach (Layer child in l.GetChildren)
            {
                if (child.ID > maxID) maxID = child.ID;
                if (child.HasChildren)
                {
                    GetMaxID(child, ref maxID);
                }
            }
        }

        #region TAKEN FROM ENTITYMANAGER... consolidation.

        /// <summary>
        /// Write the layer manager bytearray
        /// </summary>
        /// <returns></returns>
        public byte[] ToByteArray()
        {
            // The layer manager is serialized with the entity type model, which also covers Layer.
            RuntimeTypeModel metaInfo = EntityManager.DefineEntityMetaInfo(null,-1);
            using (MemoryStream ms = new MemoryStream())
            {
                try
                {
                    // Serialization errors are swallowed, so a partial or empty array may be
                    // returned.
                    metaInfo.Serialize(ms, this);
                }
                catch (Exception)
                {
                }
                return ms.ToArray();
            }
        }

        public static LayerManager byteToObject(byte[] arr)
        {

            using (MemoryStream ms = new MemoryStream(arr))
            {
                try
                {
                    // Loading uses the default protobuf-net model rather than the entity type
                    // model that ToByteArray writes with.
                    return Serializer.Deserialize<LayerManager>(ms);
                }
                catch (Exception)
                {
                    // Any failure gives null, so DeepCopy and MergeLayers can return or use null.
                    return null;
                }
            }
        }


        /// <summary>
        /// Create a deep copy of a Layer Manager
        /// </summary>
        /// <returns></returns>
        public LayerManager DeepCopy()
        {
            return byteToObject(ToByteArray());
        }

        /// <summary>
        /// The color scheme used for trusses and pattern printouts:
        ///  1) Layers: Products, Connections, Luminaires, and Controls are black.
        ///  2) “Rooms” layer is dark grey.
        ///  3) All other layers are grey.  
        /// </summary>
        /// <param name="layers"></param>
        public void  SetLayerColorsForGrayScalePrint(List<Layer> layers)
        {
            if( layers == null) layers = this.Layers;
            foreach( Layer l in layers)
            {
                if( l.HasChildren)
                {
                    // A parent layer in the black set is given black by-layer colour. Any other
                    // parent switches to by-entity colour and keeps its own colour.
                    if (l.ID == (int)SystemLayers.Products || 
                        l.ID == (int)SystemLayers.Connections ||
                        l.ID == (int)SystemLayers.Products_Controls ||
                        l.ID == (int)SystemLayers.Products_Luminaires) 
                    {
                        l.Color = Color.Black;
                        l.ColorMode = Layer.ColorModes.ByLayer;
                    }
                    else
                    {
                        l.ColorMode = Layer.ColorModes.ByEntity;
                    }

                    this.SetLayerColorsForGrayScalePrint(l.GetChildren);
                }
                else
                {
                    if (l.ID == (int)SystemLayers.Products ||
                        l.ID == (int)SystemLayers.Connections ||
                        l.ID == (int)SystemLayers.Products_Controls ||
                        l.ID == (int)SystemLayers.Products_Luminaires)
                    {
                        l.Color = Color.Black;
                        l.ColorMode = Layer.ColorModes.ByLayer;
                    }
                    else if( l.ID == (int)SystemLayers.Rooms )
                    {
                        // Rooms is dark gray only when it has no children. With children it falls
                        // into the parent branch and becomes by-entity.
                        l.Color = Color.DarkGray;
                        l.ColorMode = Layer.ColorModes.ByLayer;
                    }
                    else
                    {
                        l.Color = Color.Gray;
                        l.ColorMode = Layer.ColorModes.ByLayer;
                    }
                }
            }
        }

        /// <summary>
        /// Recurse through the layers and return a flattened ILIST of found layers.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="found"></param>
        internal void GetAllLayersFlat(IList<Layer> source, ref List<Layer> found)
        {
            // Layers are added in pre-order, with each parent placed before its children.
            foreach (Layer layer in source)
            {
                found.Add(layer);
                if (layer.HasChildren)
                {
                    GetAllLayersFlat(layer.GetChildren, ref found);
                }
            }
        }

        /// <summary>
        /// Same as... lookUp. 
        /// </summary>
        /// <returns></returns>
        public Dictionary<int,Layer> GetLookup()
        {
            // if we have no lookups... go fetch
            if (lookUp == null || lookUp.Count == 0)
            {
                // After a mode or colour change clears the cache, this rebuild is what repopulates
                // it.
                RebuildLookUp();
            }
            return lookUp;
        }

        /// <summary>
        /// Merge two layer managers layers
        /// </summary>
        /// <param name="A">Merged into result, hard stop on ID</param>
        /// <param name="B">Merged layers will have parents set to match B layer structure</param>
        /// <returns></returns>
        public static LayerManager MergeLayers(LayerManager A, LayerManager B)
        {
            // The copy is made through serialization, so layers in A are never changed. Layers
            // from B are inserted by reference and are shared with B.
            LayerManager merged = LayerManager.byteToObject(A.ToByteArray());

            Dictionary<int, Layer> resultCopy = merged.GetLookup();
            // B's lookup is refreshed first so that the loop below covers all of B's layers.
            B.RebuildLookUp();
            foreach (int idB in B.lookUp.Keys)
            {
                if (!resultCopy.ContainsKey(idB))
                {
                    // The tree is checked again because the merged cache is not updated as layers
                    // are merged in.
                    if (merged.FindLayer(idB) == null) // ensure parent has not changed
                    {
                        // A layer whose parent is missing from the merged result is skipped.
                        // Children of merged layers come along with their parent, so a later match
                        // on them finds them and skips them.
                        if (B.lookUp[idB].Parent == null) merged.MergeLayer(B.lookUp[idB], null);
                        else
                        {
                            Layer parent = merged.FindLayer(B.lookUp[idB].Parent.ID);
                            if (parent != null) merged.MergeLayer(B.lookUp[idB], parent);
                        }
                    }
                }
            }
            return merged;
        }

        #endregion

        /// <summary>
        /// These values are the fixed IDs of the system layers, and generated IDs start above 100
        /// to stay clear of them.
        /// </summary>
        public enum SystemLayers
        {
            /// <summary>
            /// Allowed Entity Types:
            /// ImageFrame
            /// </summary>
            Background = 0,

            /// <summary>
            /// Allowed Entity Types:
            /// Luminaire
            /// PPElipse, RCElipse, PolyLine, Text
            /// </summary>
            Products = 1,

            /// <summary>
            /// Allowed Entity Types:
            /// LineStyle
            /// </summary>
            Connections = 2,

            /// <summary>
            /// Allowed Entity Types:
            /// Not Sure Yet
            /// </summary>
            Rooms = 3,

            /// <summary>
            /// Allowed Entity Types:
            /// Luminaire,
            /// PPElipse, RCElipse, PolyLine, Text
            /// </summary>
            Products_Luminaires = 4,

            /// <summary>
            /// Allowed Entity Types:
            /// PPElipse, RCElipse, PolyLine, Text, Zone
            /// </summary>
            Products_Controls = 5,

            /// <summary>
            /// Allowed Entity Types... 
            /// </summary>
            Zones = 6,

            /// <summary>
            /// This is for Paper Manipulation in the Print Controller.. This is for paper stuff.
            /// Allowed Entity Types:
            /// Polyline
            /// </summary>
            PrintPaper = 7,

            /// <summary>
            /// This is a child of Connections for the Bridge Runs.
            /// </summary>
            BridgeRuns = 8,

            /// <summary>
            /// This is a PDF/Image import Layer.
            /// </summary>
            PDFimg = 9,
        }
    }
}
