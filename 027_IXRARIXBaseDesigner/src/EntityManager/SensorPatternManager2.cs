/*
 * Caches the block definitions used to draw scheduled products. It keeps one plain base symbol per
 * product ID and, for products with occupancy-sensor properties, pattern blocks that merge that
 * symbol with ring or field-of-view geometry. GetBlock is the central path: PatternsVisible, or a
 * force flag, selects the pattern cache (keyed by product ID and truncated insert height) or the
 * base cache, and missing blocks are built through the entity manager and registered in its
 * productBlocks table. UpdatePatterns runs that path for selected inserts and reports the results
 * as EntityChanges. Changing UseRings or BaseBlkDefScale discards cached patterns.
 */
using System.Reflection;
using System.Linq;
using System;
using System.Collections.Generic;
using IXRARIX.Project;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Common;


namespace IXRARIX.BaseDesigner.EntityManager
{
    public class SensorPatternManager2
    {
        private EntityManager EntMgr;
        private ProductManager Schedule;

        /// <summary>
        /// Chooses which GetBlock branch runs: the pattern cache when true, the base-symbol cache
        /// when false.
        /// </summary>
        public bool PatternsVisible { get; set; }
        private bool userings;
        /// <summary>
        /// Setting this drops every cached pattern, because ring and field-of-view patterns are
        /// built from different geometry; base symbols are kept.
        /// </summary>
        public bool UseRings
        {
            get { return userings; }
            set { userings = value; ResetPatterns(); }
        }

        //indexes: product id, plotting height (rounded down), and block definition follows
        private Dictionary<int, Dictionary<int, BlockDefinition>> PatternDefinitions; //we could just save the blockdefinitions in the main productBlocks dictionary
        /// <summary>
        /// Keyed by product ID. GetSymbolPattern and AddBaseSymbol overwrite entries, and
        /// ClearSavedProductSymbol removes them.
        /// </summary>
        private Dictionary<int, BlockDefinition> BaseSymbols;  //base symbols to check for changes to the symbol

        public double BaseBlkDefScale
        {
            get => baseBlkDefScale;
            set
            {
                baseBlkDefScale = value;

                // Base symbols and cached patterns depend on the scale, so they are dropped and
                // every scheduled product's symbol is created again.
                BaseSymbols.Clear();
                ResetPatterns();
                CreateAllLayoutProductBlocks();
            }
        }
        double baseBlkDefScale = 1;

        /// <summary>
        /// Both managers are required: GetBlock builds blocks through EntMgr, and
        /// CreateAllLayoutProductBlocks reads the product list from Schedule.
        /// </summary>
        public SensorPatternManager2(EntityManager EntMgr, ProductManager Schedule)
        {
            this.EntMgr = EntMgr;
            this.Schedule = Schedule;

            PatternDefinitions = new Dictionary<int, Dictionary<int, BlockDefinition>>();
            BaseSymbols = new Dictionary<int, BlockDefinition>();
        }

        /// <summary>
        /// Leaves EntMgr and Schedule null, so SetEntMgrAndProdMgr must run before any method that
        /// builds blocks or reads the schedule.
        /// </summary>
        private SensorPatternManager2()
        {
            PatternDefinitions = new Dictionary<int, Dictionary<int, BlockDefinition>>();
            BaseSymbols = new Dictionary<int, BlockDefinition>();
        }

        public void SetEntMgrAndProdMgr(EntityManager EntMgr, ProductManager Schedule)
        {
            this.EntMgr = EntMgr;
            this.Schedule = Schedule;
        }

        /// <summary>
        /// Only pattern blocks are dropped; base symbols survive, so the next GetBlock call
        /// rebuilds patterns on top of the existing base symbols.
        /// </summary>
        public void ResetPatterns()
        {
            PatternDefinitions.Clear();
        }

        /// <summary>
        /// Removes both cached forms for one product, so the next GetBlock call for it rebuilds
        /// from scratch. A missing ID is ignored.
        /// </summary>
        public void ClearSavedProductSymbol(int productID)
        {
            if (PatternDefinitions.ContainsKey(productID))
            {
                PatternDefinitions.Remove(productID);
            }
            
            if (BaseSymbols.ContainsKey(productID))
            {
                BaseSymbols.Remove(productID);
            }
        }

        /// <summary>
        /// This forces the manager to treat the entities in the supplied list as the base symbol for the 
        /// given product ID. Only use this when you are using an unusual public key for a product symbol.
        /// </summary>
        /// <param name="productID"></param>
        /// <param name="symbol"></param>
        public void AddBaseSymbol(int productID, BlockDefinition symbol)
        {
            // Clearing first discards any patterns that were built from the previous symbol, so
            // they cannot outlive it.
            ClearSavedProductSymbol(productID);
            BaseSymbols[productID] = symbol;
        }

        /// <summary>
        /// Always records the given symbol as the product's base symbol, even when it is returned
        /// unchanged. A pattern is looked up only when patterns are visible and the product carries
        /// occupancy-sensor properties.
        /// </summary>
        public BlockDefinition GetSymbolPattern(BlockDefinition symbol, ProductInsert instance, Product product)
        {
            EntityChanges changes = new EntityChanges();
            BaseSymbols[product.ID] = symbol;

            if (PatternsVisible)
            {
                if (product.GetProperty<OccupancySensorProperties>() == null)
                {
                    //no pattern, just return the given symbol
                    return symbol;
                }

                bool created = false;
                BlockDefinition block = GetBlock(instance, product, out created);

                return block;
            }
            else
            {
                return symbol;
            }
        }

        /// <summary>
        /// Forces the plan symbol variation on the entity manager before it builds one block for
        /// each scheduled product.
        /// </summary>
        public void CreateAllLayoutProductBlocks()
        {
            EntMgr.SymbolType = ProductManager.SymbolVariation.Plan;
            IList<Product> schedule = Schedule.GetSchedule();
            foreach (Product product in schedule)
            {
                EntMgr.CreateProductBlock(product);
            }
        }

        /// <summary>
        /// Uses the insert's Z coordinate as the plotting height.
        /// </summary>
        private BlockDefinition GetBlock(ProductInsert instance, Product product, out bool Created)
        {
            return GetBlock(product, instance.Basepoint.Z, out Created);
        }

        public BlockDefinition GetBlock(Product product, double insertHeight, out bool created, bool forcePatternsOn = false)
        {
            // The cast truncates toward zero, so heights 9.0 and 9.9 share cache slot 9. A cached
            // block, including any ring label text, is the one built for the first height seen in
            // that slot.
            int height = (int)insertHeight;

            created = false;

            if (PatternsVisible || forcePatternsOn)
            {
                // A product and height pair that is already cached is returned directly, with
                // created left false and no re-registration.
                if (PatternDefinitions.ContainsKey(product.ID) && PatternDefinitions[product.ID].ContainsKey(height))
                {
                    return PatternDefinitions[product.ID][height];
                }
                else
                {
                    // A missing base symbol is built and put on a layer chosen by product type;
                    // receptacles and switches go to the controls layer.
                    BlockDefinition baseBlock = GetProductBlockDef(product.ID);
                    if (baseBlock == null)
                    {
                        baseBlock = EntMgr.CreateProductBlock(product);
                        created = true;
                        if (product.Type == Product.ObjectType.Receptacle || product.Type == Product.ObjectType.Switch)
                        {
                            baseBlock.Layer = (int)LayerManager.SystemLayers.Products_Controls;
                        }
                        else if (product.Type == Product.ObjectType.Luminaire)
                        {
                            baseBlock.Layer = (int)LayerManager.SystemLayers.Products_Luminaires;
                        }
                        else
                        {
                            baseBlock.Layer = (int)LayerManager.SystemLayers.Products;
                        }
                    }


                    // For a sensor, the ring or field-of-view entities are merged with the base
                    // symbol into a new block on the controls layer, and only that combined block
                    // is cached under product and height. For a non-sensor, the base block is
                    // returned without caching a pattern.
                    Entity[] ring = DetermineRing(UseRings, insertHeight, product); //may be nothing if its not a sensor
                    if (ring != null)
                    {
                        baseBlock = EntMgr.CreateBlock(CombineSymbols(baseBlock.Symbol, ring), false);
                        baseBlock.Layer = (int)LayerManager.SystemLayers.Products_Controls;

                        if (!PatternDefinitions.ContainsKey(product.ID))
                        {
                            PatternDefinitions[product.ID] = new Dictionary<int, BlockDefinition>();
                        }
                        PatternDefinitions[product.ID][height] = baseBlock;
                        created = true;
                    }
                    // Each block returned from this branch is registered with the entity manager
                    // under its own ID.
                    EntMgr.productBlocks[baseBlock.ID] = baseBlock;
                    return baseBlock;
                }
            }
            else
            {
                // In this branch the result never includes sensor geometry. A new base block gets
                // the same type-based layer rules and is cached for later calls.
                if (BaseSymbols.ContainsKey(product.ID))
                {
                    return BaseSymbols[product.ID];
                }
                else
                {
                    BlockDefinition baseBlock = EntMgr.CreateProductBlock(product);
                    if (product.Type == Product.ObjectType.Receptacle || product.Type == Product.ObjectType.Switch)
                    {
                        baseBlock.Layer = (int)LayerManager.SystemLayers.Products_Controls;
                    }
                    else if (product.Type == Product.ObjectType.Luminaire)
                    {
                        baseBlock.Layer = (int)LayerManager.SystemLayers.Products_Luminaires;
                    }
                    else
                    {
                        baseBlock.Layer = (int)LayerManager.SystemLayers.Products;
                    }
                    BaseSymbols[product.ID] = baseBlock;
                    EntMgr.productBlocks[baseBlock.ID] = baseBlock;
                    created = true;
                    return baseBlock;
                }
            }
        }

        /// <summary>
        /// For each selected InstanceInfo or ProductInsert, the insert is resolved, its product
        /// looked up, and GetBlock run at the insert's Z height. A null list, other entity types,
        /// and products unknown to the schedule produce no changes.
        /// </summary>
        public EntityChanges UpdatePatterns(IList<Entity> selected)
        {
            EntityChanges changes = new EntityChanges();

            if (selected != null)
            {
                foreach (Entity ent in selected)
                {
                    if (ent is InstanceInfo || ent is ProductInsert)
                    {
                        ProductInsert instance = null;
                        if (ent is InstanceInfo)
                        {
                            instance = EntMgr.GetProductInstance(ent.ID);
                        }
                        else
                        {
                            instance = ent as ProductInsert;
                        }

                        Product product = Schedule.GetProduct(instance.ProductID);

                        if (product != null)
                        {
                            double height = instance.Basepoint.Z;
                            BlockDefinition block = GetBlock(instance, product, out bool created);


                            // When the block ID already matches, the insert is rebound silently.
                            // Otherwise the insert is reported as modified, and the block is
                            // reported as added only when GetBlock has just built it.
                            if (block != null && block.ID == instance.BlockID)
                            {
                                instance.BlockReference = block;
                            }
                            else if (block != null)
                            {
                                //the block needs to be recreated
                                instance.BlockReference = block;
                                instance.refreshSymbol = false;
                                changes.ModifiedEnt(instance);

                                if (created)
                                {
                                    changes.AddedEnt(instance.BlockReference);
                                }
                            }
                        }
                    }
                }
            }

            return changes;
        }

        /// <summary>
        /// Returns null when no base symbol is cached for the ID; the cache itself is not filled
        /// here.
        /// </summary>
        public BlockDefinition GetProductBlockDef(int productID)
        {
            if (BaseSymbols != null && BaseSymbols.ContainsKey(productID))
            {
                return BaseSymbols[productID];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Merges two entity lists into one array keyed by ID. An entity whose ID repeats an
        /// earlier one gets a new ID above the current maximum, which changes that entity object
        /// itself. Example: IDs {1,2} and {2,3} give keys {1,2,3}; the second entity with ID 2
        /// becomes 4. At least one entity must be supplied in total, because Max on an empty key
        /// set throws.
        /// </summary>
        internal static Entity[] CombineSymbols(IList<Entity> one, IList<Entity> two)
        {
            Dictionary<int, Entity> newEnts = new Dictionary<int, Entity>();
            List<Entity> modify = new List<Entity>();
            foreach (Entity ent in one)
            {
                if (newEnts.ContainsKey(ent.ID))
                {
                    modify.Add(ent);
                }
                else
                {
                    newEnts.Add(ent.ID, ent);
                }
            }
            foreach (Entity ent in two)
            {
                if (newEnts.ContainsKey(ent.ID))
                {
                    modify.Add(ent);
                }
                else
                {
                    newEnts.Add(ent.ID, ent);
                }
            }

            // Every kept key is at most this maximum, and each renumbered entity takes the next
            // value, so new IDs cannot collide.
            int nextID = newEnts.Keys.Max() + 1;
            foreach (Entity ent in modify)
            {
                ent.ID = nextID;
                nextID++;
                newEnts[ent.ID] = ent;
            }

            return newEnts.Values.ToArray();
        }

        /// <summary>
        /// Returns null when the product has no occupancy-sensor properties. In ring mode with ring
        /// symbols present, the ring nearest the height is labelled. If ring mode is requested but
        /// no ring symbols exist, the code falls through to the field-of-view branch. If ring
        /// symbols exist but there are no keys, the result is also null.
        /// </summary>
        public static Entity[] DetermineRing(bool ring, double height, Product aProduct)
        {
            OccupancySensorProperties props = aProduct.GetProperty<OccupancySensorProperties>();
            if (props != null)
            {
                if (ring && props.RingSymbols != null)
                {
                    int key = NearestKey(height, props.RingSymbols.Keys.ToArray());
                    if (key > -1)
                    {
                        return AddRingLabel(key, props.RingSymbols[key], height);
                    }
                }
                else if (props.FieldOfViewSymbols != null)
                {
                    List<Entity> viewEntities = new List<Entity>();
                    // Field-of-view entities are read from keys 0 and 1 only; any other keys in
                    // the dictionary are ignored.
                    if (props.FieldOfViewSymbols.ContainsKey(0) && props.FieldOfViewSymbols[0] != null)
                    {
                        viewEntities.AddRange(props.FieldOfViewSymbols[0]); //the actual field of view entities
                    }
                    if (props.FieldOfViewSymbols.ContainsKey(1) && props.FieldOfViewSymbols[1] != null)
                    {
                        viewEntities.AddRange(props.FieldOfViewSymbols[1]); //the actual field of view entities
                    }

                    List<Entity> adjustedViewEnts = new List<Entity>();
                    //move the view entities slightly below the symbol
                    foreach (Entity ent in viewEntities)
                    {
                        // Deep copies keep the stored field-of-view geometry unmoved. Each copy is
                        // lowered 11 units in Z.
                        Entity adjustedEnt = ent.DeepCopy();
                        adjustedEnt.Move(new Vector3(0, 0, -11));
                        adjustedViewEnts.Add(adjustedEnt);
                    }

                    return adjustedViewEnts.ToArray();

                }
            }

            return null;
        }

        /// <summary>
        /// Adds a text entity directly north east west and south of the given ring, 
        /// and basepoint at the given height. This edits the given ring.
        /// </summary>
        /// <param name="height"></param>
        /// <param name="ring"></param>
        /// <returns></returns>
        private static Entity[] AddRingLabel(int height, Entity[] ring, double actualHeight)
        {

            // Here height is the matched ring key and actualHeight is the insert height printed on
            // the labels. If height is not positive, ring is null, or no arc has a positive
            // radius, the original array is returned unlabelled and unmoved.
            if (height > 0 && ring != null)
            {
                double rad = 0;
                int maxid = 1;
                List<Entity> newEnts = new List<Entity>();
                foreach(Entity ent in ring)
                {
                    if (ent != null)
                    {
                        // Only copies of arcs reach the result, and the last arc sets the radius.
                        // Other ring entities are only checked for their IDs.
                        if (ent is Arc)
                        {
                            Arc a = (Arc)ent;
                            rad = a.Radius;
                            newEnts.Add(a.DeepCopy());

                            //restart the scale of the sensor
                            if (a.ShapeScale != 1)
                            {
                                // Rescales the stored arc, not the copy already added above, so
                                // the change applies to later uses of this ring.
                                a.Scale(a.Basepoint, 1, 1);
                            }
                        }

                        if (ent.ID > maxid)
                        {
                            maxid = ent.ID;
                        }
                    }
                }

                if(rad > 0)
                {
                    // The four labels share one ID, one above the highest ID in the ring. They sit
                    // on the ±X and ±Y axes at the ring radius, at Z equal to the ring key.
                    maxid++;
                    //add the text in each one of the cardinal directions
                    Vector3[] locs = new Vector3[]
                    {
                        new Vector3(rad, 0, height),
                        new Vector3(-rad, 0, height),
                        new Vector3(0, rad, height),
                        new Vector3(0, -rad, height)
                    };

                    foreach(Vector3 loc in locs)
                    {
                        // Prints at most two decimals, e.g. 8.5 gives "8.5", 10 gives "10" and
                        // 9.126 gives "9.13".
                        Text label = new Text(maxid, string.Format("{0:0.##}", actualHeight));
                        label.Basepoint = loc;
                        label.Font = new System.Drawing.Font("Arial", 1); ;
                        label.HorizontalAlignment = Text.HAlign.Center;
                        label.VerticalAlignment = Text.VAlign.Center;
                        label.HasWipeout = true;
                        newEnts.Add(label);
                    }

                    //move the entities slightly below the symbol
                    foreach (Entity ent in newEnts)
                    {
                        // Moves the arc copies and the labels together, so the whole ring sits 11
                        // units below the symbol.
                        ent.Move(new Vector3(0, 0, -11));
                    }


                    return newEnts.ToArray();
                }
            }

            return ring;
        }

        /// <summary>
        /// Linear scan. The strict less-than means ties keep the earlier key: height 9 with keys
        /// [8,10] gives 8, and height 9.5 with keys [8,10,12] gives 10. Empty keys give -1.
        /// </summary>
        private static int NearestKey(double height, IList<int> keys)
        {
            double previous = double.MaxValue;
            int closest = -1;
            foreach(int k in keys)
            {
                if(Math.Abs(k - height) < previous)
                {
                    previous = Math.Abs(k - height);
                    closest = k;
                }
            }
            return closest;
        }

        /// <summary>
        /// When the cache is empty, the entity manager is first asked to build every scheduled
        /// product's block. The live dictionary is returned, not a copy.
        /// </summary>
        public Dictionary<int, BlockDefinition> GetProductBaseSymbols()
        {
            if (BaseSymbols.Count == 0)
            {
                CreateAllLayoutProductBlocks();
            }
            return BaseSymbols;
        }

        /// <summary>
        /// With field-of-view patterns showing, each patterned product contributes the block for
        /// whichever height its inner dictionary enumerates first. Base symbols fill in the
        /// remaining products, and the result is a new dictionary. Otherwise the live base-symbol
        /// dictionary is returned. Both paths set the label attributes first.
        /// </summary>
        public Dictionary<int, BlockDefinition> GetProductSymbols()
        {
            if (PatternsVisible && !userings)
            {
                //take all the first patterns, then add the base symbol for anything without a pattern
                //pattern definitions is indexed product id, height, 
                Dictionary<int, BlockDefinition> b = new Dictionary<int, BlockDefinition>();

                foreach (int key in PatternDefinitions.Keys)
                {
                    if (PatternDefinitions[key].Keys.Count > 0)
                    {
                        int height = PatternDefinitions[key].Keys.FirstOrDefault();
                        b.Add(key, PatternDefinitions[key][height]);
                    }
                }

                foreach (KeyValuePair<int, BlockDefinition> pair in BaseSymbols)
                {
                    if (!b.ContainsKey(pair.Key))
                    {
                        b.Add(pair.Key, pair.Value);
                    }
                }

                SyncExpectedAttributes(b);

                return b;
            }
            else
            {
                SyncExpectedAttributes(BaseSymbols);
                return BaseSymbols;
            }
        }

        /// <summary>
        /// Set the expected attributes on each symbol, placed relative to its base symbol. 
        /// </summary>
        /// <param name="symbols"></param>
        private void SyncExpectedAttributes(Dictionary<int, BlockDefinition> symbols)
        {
            // Positions are measured on BaseSymbols[pair.Key] rather than on the symbol itself, so
            // every key in symbols must also exist in BaseSymbols, or the lookup throws.
            foreach (KeyValuePair<int, BlockDefinition> pair in symbols)
            {
                //product catalog
                BlockAttribute att1 = new BlockAttribute("Tag", "", EntMgr.ProductLabelHeight, BlockDefinition.DetermineLabelLocationOnBounds(BlockAttribute.Position.Top, BaseSymbols[pair.Key]), Text.HAlign.Center, Text.VAlign.Bottom,  BlockAttribute.Position.Top);
                pair.Value.Attributes["Tag"] = att1;
                att1.Wipeout = true;

                //catalog number
                BlockAttribute att2 = new BlockAttribute("Catalog", "", EntMgr.ProductLabelHeight, BlockDefinition.DetermineLabelLocationOnBounds(BlockAttribute.Position.Bottom, BaseSymbols[pair.Key]), Text.HAlign.Center, Text.VAlign.Top, BlockAttribute.Position.Bottom);
                pair.Value.Attributes["Catalog"] = att2;
                att2.Wipeout = true;

                //zone label
                BlockAttribute att3 = new BlockAttribute("Zone", "", EntMgr.ProductLabelHeight, BlockDefinition.DetermineLabelLocationOnBounds(BlockAttribute.Position.Bottom, BaseSymbols[pair.Key]), Text.HAlign.Center, Text.VAlign.Top, BlockAttribute.Position.Bottom);
                //move the position slightly to make up for the wipeout
                att3.Basepoint -= new Vector3(0, 1.33 * EntMgr.ProductLabelHeight, 0);
                // Zone shares Catalog's bottom anchor but is lowered by 1.33 label heights; with a
                // label height of 3, it moves down 3.99.
                pair.Value.Attributes["Zone"] = att3;
                att3.Wipeout = true;

                //center label
                BlockAttribute att4 = new BlockAttribute("Label", "", EntMgr.ProductLabelHeight, BlockDefinition.DetermineLabelLocationOnBounds(BlockAttribute.Position.Center, BaseSymbols[pair.Key]), Text.HAlign.Center, Text.VAlign.Center, BlockAttribute.Position.Center);
                // The centre label is the only one of the four attributes left without a wipeout.
                pair.Value.Attributes["Label"] = att4;

            }
        }

    }



}
