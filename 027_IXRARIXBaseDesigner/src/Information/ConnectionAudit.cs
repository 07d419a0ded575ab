/*
 * Audits a project's connection graph and layout drawings against a set of design rules and
 * collects the findings as AuditMessage objects. Findings are kept both in a flat list and in
 * AuditGroup groups keyed by drawing or by test name. PerformAudit clears prior results, loads a
 * drawing-to-insert-to-node lookup from the project's Connection manager, runs the project-wide
 * tree tests in a fixed order, then runs three per-drawing tests for each layout designer. The
 * tests share state: NetworkOrphans fills SystemControllers for NecyNgwyGFXTest, and walkTree
 * (through DeviceDepthTest) fills SystemBridges for FrescoOnBridge, so reordering those calls
 * changes results. BusPowerTest moves signed supply and draw figures through each default-wire
 * tree in both directions and reports connected runs left without supply.
 */
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.Project;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.BaseDesigner.Information
{
    /// <summary>
    /// Every test writes into the shared Messages, MessageGroups and IDs fields, so results are
    /// only complete after PerformAudit returns.
    /// </summary>
    public class ConnectionAudit
    {
        private Project.Project project { get; set; }
        private Connection ConnectionMgr { get; set; }

        /// <summary>
        /// Drawing DesignerID, then product-insert ID, to the connection nodes for that insert. It
        /// is refreshed at the start of each PerformAudit and read by UnconnectedNLight and both
        /// Fresco tests.
        /// </summary>
        private Dictionary<int, Dictionary<int, List<ConnectionNode>>> DrawingProductLookup { get; set; }
        /// <summary>
        /// PerformAudit returns this same instance, so the next audit clears the list that an
        /// earlier caller is still holding.
        /// </summary>
        public List<AuditMessage> Messages = new List<AuditMessage>();

        /// <summary>
        /// Groups built either per drawing through AddToGroups, named by the drawing title, or per
        /// test for the project-wide tests.
        /// </summary>
        private List<AuditGroup> MessageGroups = new List<AuditGroup>();
        /// <summary>
        /// Network-level nodes met by walkTree during DeviceDepthTest and read by bridgeUp and
        /// bridgeDown, so FrescoOnBridge depends on DeviceDepthTest having run first.
        /// </summary>
        private List<ConnectionNode> SystemBridges;
        /// <summary>
        /// Root nodes whose product is a gateway. NetworkOrphans fills this list and
        /// NecyNgwyGFXTest reads it.
        /// </summary>
        private List<ConnectionNode> SystemControllers;

        /// <summary>
        /// Source of message IDs; it is replaced in Reset, so numbering restarts with each audit.
        /// </summary>
        private IDManager IDs;

        public ConnectionAudit(IXRARIX.Project.Project project)
        {
            this.project = project;
            // Cached here; PerformAudit skips every test when this is null.
            ConnectionMgr = this.project.Connections;
            IDs = new IDManager(1);
        }

        /// <summary>
        /// Builds a fresh list over the existing group objects. The first group whose Name equals
        /// dwg.Title goes first, then every other group in the order the tests added them. Matching
        /// is by title, not DesignerID, so a project-wide group such as "Orphans" would be put
        /// first for a drawing with that title. Before any audit, the result is empty.
        /// </summary>
        public List<AuditGroup> GetMessages(BaseDesigner dwg)
        {
            List<AuditGroup> groups = new List<AuditGroup>();
            AuditGroup dwgGroup = MessageGroups.Where(x => x.Name == dwg.Title).FirstOrDefault();
            if (dwgGroup != null)
            {
                groups.Add(dwgGroup);
                string title = dwg.Title;
            }
            foreach (AuditGroup group in MessageGroups)
            {
                if (group != dwgGroup)
                {
                    groups.Add(group);
                }
            }
            return groups;
        }

        /// <summary>
        /// Runs the whole audit and returns the Messages field itself. When the project or its
        /// connection manager is null, only Reset runs and the returned list is empty. Each call
        /// starts from scratch through Reset, so repeated calls replace earlier results rather than
        /// add to them.
        /// </summary>
        public List<AuditMessage> PerformAudit()
        {
            Reset();
            if (project != null && ConnectionMgr != null)
            {
                ConnectionMgr.GetRecentProductLookup(5000);
                // An insert that is missing from a drawing's inner map has no connection node; a
                // drawing with no entry has no connections recorded.
                DrawingProductLookup = ConnectionMgr.GetProductLookup();
                //Get general system feedback on products
                NetworkOrphans();

                // Order matters here: NetworkOrphans, just above, fills SystemControllers for
                // NecyNgwyGFXTest, and DeviceDepthTest fills SystemBridges for FrescoOnBridge.
                DeviceDepthTest();
                BridgeDepthTest();
                FrescoOnBridge();
                FrescoOnFrescoCAT5();
                NecyNgwyGFXTest();
                BusPowerTest();

                // These tests need a drawing's entities and file their messages under that drawing
                // through AddToGroups.
                foreach (BaseDesigner dwg in project.GetLayoutDesigners())
                {
                    OverlapTest(dwg);
                    UnconnectedNLight(dwg);
                    BadRoomTest(dwg);
                }
            }
            return Messages;
        }

        /// <summary>
        /// Clears results and recreates the shared node lists and the ID source. Without fresh
        /// lists, nodes from a previous audit would stay in SystemBridges and SystemControllers and
        /// affect the dependent tests.
        /// </summary>
        private void Reset()
        {
            Messages.Clear();
            MessageGroups.Clear();
            IDs = new IDManager(1);
            SystemControllers = new List<ConnectionNode>();
            SystemBridges = new List<ConnectionNode>();
        }

        #region CONNECTION TESTS      

        /// <summary>
        /// NECY may only have more than 2 connections if one of those is a nGWY2GFX
        /// </summary>
        private void NecyNgwyGFXTest()
        {
            // Only controller roots found by NetworkOrphans are checked. A network-level
            // controller whose catalog starts with the prefix tested and has more than two direct
            // children is an error unless one child's catalog contains both "gwy" and "gfx". Once
            // such a child is found, any child count passes.
            if (SystemControllers != null && SystemControllers.Count > 0)
            {
                List<AuditMessage> messages = new List<AuditMessage>();
                foreach(ConnectionNode node in SystemControllers)
                {
                    // Controllers whose product is missing from the schedule are skipped without a
                    // message.
                    Product p = project.ProductSchedule.GetProduct(node.Product.ProductID);
                    if (p != null && p.IsNetworkLevel() == true)
                    {
                        bool nGWY2GFXFound =  false;
                        // Example: three children with none matching gives one error; three
                        // children with one matching gives no message; two children are never
                        // examined.
                        if (p.Catalog.ToLowerInvariant().StartsWith("necy") && node.Children.Count > 2)
                        {                            
                            foreach (ConnectionNode child in node.Children)
                            {
                                Product childProd = project.ProductSchedule.GetProduct(child.Product.ProductID);
                                if (childProd != null)
                                {
                                    string catLow = childProd.Catalog.ToLowerInvariant();
                                    if (catLow.Contains("gwy") && catLow.Contains("gfx"))
                                    {
                                        nGWY2GFXFound = true;
                                        break;
                                    }
                                }
                            }
                            if (nGWY2GFXFound == false)
                            { 
                                AuditMessage m = new AuditMessage(IDs.GetNewID(), "nECY has too many Connections", node.DrawingID, new List<Drawing.Entity>() { node.Product });
                                m.Type = AuditMessage.MessageType.Error;
                                m.Description = "nECY can only have 3 connections if 1 is a nGWY2GFX";
                                Messages.Add(m);
                                // Filed under the controller's own drawing through AddToGroups,
                                // unlike the other project-wide tests, which each make one group
                                // per test.
                                AddToGroups(project.GetDrawing(node.DrawingID), new List<AuditMessage>() { m });
                            }
                        }
                    }
                }
            }
        }


        #endregion



        #region SENSING TESTS        

        /// <summary>
        /// Compares the basepoint of every product insert in the drawing with every other one and
        /// reports each close pair once, as an error listing both inserts and their labels. The
        /// nested loops visit each pair in both orders, so the key set below suppresses the second
        /// visit.
        /// </summary>
        private void OverlapTest(BaseDesigner dwg)
        {
            List<AuditMessage> messages = new List<AuditMessage>();
            HashSet<string> foundOverlaps = new HashSet<string>();
            ProductInsert[] pIns = dwg.designManager.Entities.GetAllProducts();
            // Basepoints closer than this distance in drawing coordinates count as overlapping.
            // The work grows with the square of the insert count.
            double overlapDistance = 0.1;
            foreach (ProductInsert pIn in pIns)
            {
                foreach (ProductInsert otherProductInsert in pIns)
                {                                        
                    if (otherProductInsert != pIn)
                    {                        
                        double distance = Vector3.Distance(otherProductInsert.Basepoint, pIn.Basepoint);
                        if(distance < overlapDistance)
                        { 
                            // An ID is drawn before the duplicate check, so the mirrored visit of
                            // a pair uses up an ID and message IDs in the result can have gaps.
                            AuditMessage m = new AuditMessage(IDs.GetNewID(), "Overlap", dwg.DesignerID, new List<Drawing.Entity>() { pIn, otherProductInsert });
                            m.Type = AuditMessage.MessageType.Error;
                            // Both concatenation orders are stored, so whichever order the pair is
                            // met in second finds its key already present. Example: inserts 4 and
                            // 9 store "49" and "94".
                            string firstKey = pIn.ID.ToString() + otherProductInsert.ID.ToString();
                            string secondKey = otherProductInsert.ID.ToString() + pIn.ID.ToString();
                            if (foundOverlaps.Contains(firstKey) == false && foundOverlaps.Contains(secondKey) == false)
                            {
                                // Labels are appended to whatever description the constructor set,
                                // first insert first, with a space before the second. A product
                                // missing from the schedule leaves its label out.
                                Product iProd = project.ProductSchedule.GetProduct(pIn.ProductID);
                                if (iProd != null)
                                {
                                    m.Description += iProd.Label;
                                }
                                Product insProd = project.ProductSchedule.GetProduct(otherProductInsert.ProductID);
                                if (insProd != null)
                                {
                                    m.Description += " " + insProd.Label;
                                }
                                foundOverlaps.Add(firstKey);
                                foundOverlaps.Add(secondKey);
                                messages.Add(m);
                            }
                        }
                    }
                }
            }
            Messages.AddRange(messages);
            AddToGroups(dwg, messages);
        }

        /// <summary>
        /// Gives one warning per Room entity for which IsSelfCrossing is true, filed under the
        /// drawing; drawings with no such rooms add nothing.
        /// </summary>
        private void BadRoomTest(BaseDesigner dwg)
        {            
            List<AuditMessage> messages = new List<AuditMessage>();
            List<Room> rooms = dwg.designManager.Entities.GetAllType<Room>();
            foreach (Room r in rooms)
            {
                if(r.IsSelfCrossing())
                {
                    AuditMessage m = new AuditMessage(IDs.GetNewID(), "Self Crossing Room", dwg.DesignerID, new List<Drawing.Entity>() { r });
                    m.Type = AuditMessage.MessageType.Warning;
                    m.Description = "Will not clip sensor patterns";
                    messages.Add(m);
                }
            }                        
            Messages.AddRange(messages);
            AddToGroups(dwg, messages);
        }
            
        #endregion        

        #region CONNECTIONS

        /// <summary>
        /// Reports enabled inserts (IsnLightEnabled) that have no connection node. When the drawing
        /// has an entry in the lookup, each unconnected enabled insert gets its own "Not Connected"
        /// message. When the drawing has no entry at all, the drawing gets a single "No
        /// Connections" message if it holds at least one enabled product.
        /// </summary>
        private void UnconnectedNLight(BaseDesigner dwg)
        {
            List<AuditMessage> messages = new List<AuditMessage>();
           
            ProductInsert[] productInserts = dwg.designManager.Entities.GetAllProducts();
            if (DrawingProductLookup.ContainsKey(dwg.DesignerID))
            {
                Dictionary<int, List<ConnectionNode>> dwgProductLookup = DrawingProductLookup[dwg.DesignerID];                                
                List<ProductInsert> pinsNLight = new List<ProductInsert>();

                foreach (ProductInsert pIn in productInserts)
                {
                    // Absence from the inner map means no connection node references this insert.
                    // Inserts whose product is not in the schedule are skipped.
                    if (!dwgProductLookup.ContainsKey(pIn.ID))
                    {
                        Product p = project.ProductSchedule.GetProduct(pIn.ProductID);
                        if (p != null && p.IsnLightEnabled())
                        {
                            AuditMessage m = new AuditMessage(IDs.GetNewID(), "Not Connected", dwg.DesignerID, new List<Drawing.Entity>() { pIn });
                            Product pInProduct = project.ProductSchedule.GetProduct(pIn.ProductID);
                            if (pInProduct != null)
                            {
                                m.Description = pInProduct.Label;
                            }                            
                            messages.Add(m);
                        }
                    }
                }
            }
            else if (productInserts.Count() > 0)
            {
                // No connections are recorded for this drawing, so one drawing-level message
                // replaces the per-insert ones. The search stops at the first enabled product.
                bool containsNLight = false;
                foreach (ProductInsert pIn in productInserts)
                {
                    Product p = project.ProductSchedule.GetProduct(pIn.ProductID);
                    if (p != null && p.IsnLightEnabled())
                    {
                        containsNLight = true;
                        break;
                    }
                }
                if (containsNLight)
                {
                    // With an empty entity list, the message points at the drawing and not at any
                    // insert, and it keeps the constructor's default type and description.
                    AuditMessage m = new AuditMessage(IDs.GetNewID(), "No Connections", dwg.DesignerID, new List<Drawing.Entity>());
                    messages.Add(m);
                }                
            }

            Messages.AddRange(messages);
            AddToGroups(dwg, messages);
        }

        /// <summary>
        /// Files messages under the group whose DrawingID equals the drawing's DesignerID, creating
        /// that group, named by the drawing title, on first use. Null or empty lists are ignored,
        /// so drawings without findings get no group. Later calls for the same drawing append to
        /// its group, which is how several tests share one drawing group.
        /// </summary>
        private void AddToGroups(BaseDesigner dwg, List<AuditMessage> msgs)
        {
            if (msgs != null && msgs.Count > 0)
            {
                AuditGroup dwgGroup = MessageGroups.Where(x => x.DrawingID == dwg.DesignerID).FirstOrDefault();
                if (dwgGroup != null)
                {
                    dwgGroup.Messages.AddRange(msgs);
                }
                else
                {
                    MessageGroups.Add(new AuditGroup(dwg.Title, dwg.DesignerID, msgs));
                }
            }
        }

        #endregion

        #region CONNECTION TREE 

        /// <summary>
        /// Flags product nodes whose position in their run passes 128, counting from 1 at the root
        /// or at the first node below a network-level node. It then makes one message per drawing
        /// listing those nodes' products, all in one "Run Depth" group.
        /// </summary>
        private void DeviceDepthTest()
        {
            List<AuditMessage> messages = new List<AuditMessage>();
            List<ConnectionNode> beyondLimits = new List<ConnectionNode>();            
            //loop thru nodes in project connection graph
            foreach (ConnectionNode root in ConnectionMgr.ConnectionTree)
            {
                //only check runs on the default wire type
                if (root.WireTypeID == project.ProductSchedule.GetDefaultWireType().ID)
                {
                    // Counting starts at 1, so the root is the first device of its run. As a side
                    // effect, this walk fills SystemBridges.
                    walkTree(1, root, beyondLimits);
                }
            }

            if (beyondLimits.Count > 0)
            {
                // Sorting by DrawingID puts each drawing's nodes together, so the loop opens a new
                // message whenever the drawing changes. Example: nodes in drawings 3, 5, 3 sort to
                // 3, 3, 5 and give two messages.
                var beyond = beyondLimits.OrderBy(x => x.DrawingID);
                int currDwgID = -1;
                // Placeholder so that m is assigned before the loop. It is never added to
                // messages, and the first node from any drawing other than -1 replaces it.
                AuditMessage m = new AuditMessage(IDs.GetNewID(), "Device Run Limit Exceeded", -1, new List<Drawing.Entity>());
                foreach (ConnectionNode cn in beyond)
                {
                    if (currDwgID != cn.DrawingID)
                    {
                        currDwgID = cn.DrawingID;
                        m = new AuditMessage(IDs.GetNewID(), "Device Run Limit Exceeded", cn.DrawingID, new List<Drawing.Entity>());
                        m.Description = "More than 128 after bridge";
                        messages.Add(m);
                    }
                    if(m != null && cn.Product != null)
                    { 
                        m.Entities.Add(cn.Product);
                    }
                }
                if (messages.Count > 0)
                {
                    Messages.AddRange(messages);                                       
                    // A project-wide group named after the test, not after a drawing.
                    MessageGroups.Add(new AuditGroup("Run Depth", messages));
                }
            }
        }

        /// <summary>
        /// Counts network-level nodes along each path from a default-wire root and flags any node
        /// deeper than nine. The grouping loop below works as in DeviceDepthTest, giving one
        /// message per drawing in a "Bridge Depth" group.
        /// </summary>
        private void BridgeDepthTest()
        {
            List<AuditMessage> messages = new List<AuditMessage>();
            List<ConnectionNode> beyondLimits = new List<ConnectionNode>();
            //loop thru nodes in project connection graph
            foreach (ConnectionNode root in ConnectionMgr.ConnectionTree)
            {
                //only check runs on the default wire type
                if (root.WireTypeID == project.ProductSchedule.GetDefaultWireType().ID)
                {
                    // Starting at 0 makes the first network-level node count as 1.
                    walkBridgeTree(0, root, beyondLimits);
                }
            }

            if (beyondLimits.Count > 0)
            {
                var beyond = beyondLimits.OrderBy(x => x.DrawingID);
                int currDwgID = -1;
                AuditMessage m = new AuditMessage(IDs.GetNewID(), "Bridge Depth Limit Exceeded", -1, new List<Drawing.Entity>());
                foreach (ConnectionNode cn in beyond)
                {
                    if (currDwgID != cn.DrawingID)
                    {
                        currDwgID = cn.DrawingID;
                        m = new AuditMessage(IDs.GetNewID(), "Bridge Depth Limit Exceeded", cn.DrawingID, new List<Drawing.Entity>());
                        m.Description = "More than 9 bridges deep";
                        messages.Add(m);
                    }
                    if (m != null && cn.Product != null)
                    {
                        m.Entities.Add(cn.Product);
                    }
                }
                if (messages.Count > 0)
                {
                    Messages.AddRange(messages);
                    MessageGroups.Add(new AuditGroup("Bridge Depth", messages));
                }
            }
        }

        /// <summary>
        /// Recursive depth counter for DeviceDepthTest. currentCount is the node's position in its
        /// run. A network-level node resets the count so its children start again at 1, and the
        /// node itself is added to SystemBridges. Example: a bridge followed by a chain of 129
        /// plain devices gives the devices counts 1 to 129, and only the last is flagged. The count
        /// is passed by value, so sibling branches do not affect each other.
        /// </summary>
        private void walkTree(int currentCount, ConnectionNode node, List<ConnectionNode> beyondLimit)
        {
            // Checked before the reset, so a network-level node that is itself past 128 is still
            // flagged. Nodes without a product are never flagged but still advance the count.
            if (currentCount > 128 && node.Product != null)
            {
                beyondLimit.Add(node);
            }
            //if new bridge, reset count to 0
            if (node.Product != null)
            {
                Product p = project.ProductSchedule.GetProduct(node.Product.ProductID);
                if (p != null && p.IsNetworkLevel())
                {
                    currentCount = 0;
                    SystemBridges.Add(node);
                }
            }
            currentCount++;
            foreach (ConnectionNode child in node.Children)
            {
                walkTree(currentCount, child, beyondLimit);
            }
        }

        /// <summary>
        /// Recursive bridge counter for BridgeDepthTest. Only network-level nodes increment the
        /// count, and only their children are visited. The walk therefore stops at the first node
        /// that has no product or is not network-level, and nodes below it are never reached.
        /// Example: a chain of ten bridges from a root gives counts 1 to 10 and flags the tenth.
        /// </summary>
        private void walkBridgeTree(int currentCount, ConnectionNode node, List<ConnectionNode> beyondLimit)
        {
            if (currentCount > 128 && node.Product != null)
            {
                beyondLimit.Add(node);
            }
            //count bridges going down the tree
            if (node.Product != null)
            {
                Product p = project.ProductSchedule.GetProduct(node.Product.ProductID);
                if (p != null && p.IsNetworkLevel())
                {
                    currentCount++;
                    if (currentCount > 9)
                    {
                        beyondLimit.Add(node);
                    }                    
                    foreach (ConnectionNode child in node.Children)
                    {
                        walkBridgeTree(currentCount, child, beyondLimit);
                    }
                }
            }
        }

        /// <summary>
        /// Looks only at the top-level nodes of the connection tree. Roots whose product is
        /// network-level mark the project as networked, and those that are gateways become
        /// SystemControllers. If any network-level root exists, every other root whose product's
        /// manufacturer matches the literal below is reported in an "Orphans" group. A
        /// network-level root is reported as an isolated bridge and any other root as a run not
        /// connected to a bridge. Without a network-level root, nothing is reported.
        /// </summary>
        private void NetworkOrphans()
        {            
            List<AuditMessage> messages = new List<AuditMessage>();

            //If no bridges then bail
            bool hasBridge = false;
            ConnectionNode lastNetworkNode = null;
            foreach (ConnectionNode root in ConnectionMgr.ConnectionTree)
            {
                if (root.Product != null)
                {
                    Product p = project.ProductSchedule.GetProduct(root.Product.ProductID);
                    if (p != null && p.IsNetworkLevel())
                    {
                        hasBridge = true;
                        //figure out if its a nGWY/nECY               
                        if (p.IsGateway())
                        {
                            lastNetworkNode = root;
                            SystemControllers.Add(lastNetworkNode);
                        }
                    }
                }
            }
            if(hasBridge)
            { 
                foreach (ConnectionNode node in ConnectionMgr.ConnectionTree)
                {
                    // Excluding controllers leaves roots that, being top-level, have no controller
                    // above them; a root with no product is skipped. The manufacturer comparison
                    // ignores case and skips null or empty values.
                    if (!SystemControllers.Contains(node) && node.Product != null)
                    {
                        Product p = project.ProductSchedule.GetProduct(node.Product.ProductID);
                        if (p != null && !string.IsNullOrEmpty(p.Manufacturer) && p.Manufacturer.ToLowerInvariant() == "nlight")                            
                        {
                            if (p.IsNetworkLevel())
                            {
                                AuditMessage m = new AuditMessage(IDs.GetNewID(), "Isolated Bridge", node.DrawingID, new List<Drawing.Entity>() { node.Product });
                                m.Description = "Bridge not connected to nECY/nGWY";
                                messages.Add(m);
                            }
                            else
                            {
                                AuditMessage m = new AuditMessage(IDs.GetNewID(), "Not networked", node.DrawingID, new List<Drawing.Entity>() { node.Product });
                                m.Description = "Run not connected to bridge";
                                messages.Add(m);
                            }
                        }
                    }
                }
                if(messages.Count > 0)
                {
                    Messages.AddRange(messages);
                    MessageGroups.Add(new AuditGroup("Orphans", messages));
                }
            }
        }

        #endregion

        #region FRESCO         
        /// <summary>
        /// Frescos can not be connected to bridges
        /// </summary>
        private void FrescoOnBridge()
        {
            // Finds Control products whose catalog contains "7tsn" and collects the connection
            // nodes of their inserts across all layout drawings. Each node with a SystemBridges
            // member anywhere above or below it in its tree is reported as an error. Nothing
            // happens when no such products exist or SystemBridges is empty, which is the case
            // unless DeviceDepthTest ran first and met a network-level node.
            List<AuditMessage> messages = new List<AuditMessage>();
            List<int> fresco7tsns = new List<int>();
            // Matching is by catalog substring, ignoring case, within the Control schedule only;
            // the result is product IDs, not inserts.
            foreach(Product p in project.ProductSchedule.GetSchedule(Product.ObjectType.Control))
            {
                if(p.Catalog.ToLowerInvariant().Contains("7tsn"))
                {
                    fresco7tsns.Add(p.ID);
                }
            }

            Dictionary<int, List<ProductInsert>> frescoPinsByDrawing = new Dictionary<int, List<ProductInsert>>();
            if (fresco7tsns.Count > 0 && SystemBridges.Count > 0)
            {
                //get all drawings which contain a fresco              
                foreach (BaseDesigner dwg in project.GetLayoutDesigners())
                {
                    // Per drawing, the inserts of all matching product IDs are merged into one
                    // list keyed by DesignerID.
                    foreach(int productid in fresco7tsns)
                    {
                        ProductInsert[] productInserts = dwg.designManager.Entities.GetProductsByProductID(productid);
                        if (productInserts != null && productInserts.Length > 0)
                        {
                            if (frescoPinsByDrawing.ContainsKey(dwg.DesignerID))
                            {
                                frescoPinsByDrawing[dwg.DesignerID].AddRange(productInserts);
                            }
                            else
                            {
                                frescoPinsByDrawing[dwg.DesignerID] = productInserts.ToList();
                            }
                        }
                    }                    
                }

                //collect the connection nodes of those frescos
                List<ConnectionNode> frescoNodesOnCat5Networks = new List<ConnectionNode>();
                // Inserts become connection nodes through the lookup. Inserts without a node, and
                // drawings without connections, drop out, and one insert can give several nodes.
                foreach(int dwgID in frescoPinsByDrawing.Keys)
                {
                    if (DrawingProductLookup.ContainsKey(dwgID))
                    {
                        foreach (ProductInsert pin in frescoPinsByDrawing[dwgID])
                        {
                            if (DrawingProductLookup[dwgID].ContainsKey(pin.ID))
                            {
                                frescoNodesOnCat5Networks.AddRange(DrawingProductLookup[dwgID][pin.ID]);
                            }
                        }
                    }                    
                }

                foreach (ConnectionNode cNode in frescoNodesOnCat5Networks)
                {
                    //Figure if this fresco is on a bridge possibly downstream
                    //or possibly upstream....
                    bool bridgeIsUp = bridgeUp(cNode);
                    bool bridgeIsDown = bridgeDown(cNode);                
                    // The node itself is not tested: bridgeUp looks only at ancestors and
                    // bridgeDown only at descendants.
                    if(bridgeIsUp || bridgeIsDown)
                    {
                        AuditMessage m = new AuditMessage(IDs.GetNewID(), "Fresco on Bridge", cNode.DrawingID, new List<Drawing.Entity>() { cNode.Product });
                        m.Description = "Cannot be on network";
                        m.Type = AuditMessage.MessageType.Error;
                        messages.Add(m);
                    }                    
                }

                if (messages.Count > 0)
                {
                    Messages.AddRange(messages);
                    MessageGroups.Add(new AuditGroup("Fresco", messages));
                }
            }
        }

        /// <summary>
        /// Collects products and nodes the same way as FrescoOnBridge but needs no bridges. It
        /// reports each node that has another matching product somewhere below it, where that
        /// product's own connection uses the default wire type.
        /// </summary>
        private void FrescoOnFrescoCAT5()
        {
            List<AuditMessage> messages = new List<AuditMessage>();
            List<int> fresco7tsns = new List<int>();
            foreach (Product p in project.ProductSchedule.GetSchedule(Product.ObjectType.Control))
            {
                if (p.Catalog.ToLowerInvariant().Contains("7tsn"))
                {
                    fresco7tsns.Add(p.ID);
                }
            }

            Dictionary<int, List<ProductInsert>> frescoPinsByDrawing = new Dictionary<int, List<ProductInsert>>();
            if (fresco7tsns.Count > 0)
            {
                //get all drawings which contain a fresco              
                foreach (BaseDesigner dwg in project.GetLayoutDesigners())
                {
                    foreach (int productid in fresco7tsns)
                    {
                        ProductInsert[] productInserts = dwg.designManager.Entities.GetProductsByProductID(productid);
                        if (productInserts != null && productInserts.Length > 0)
                        {
                            if (frescoPinsByDrawing.ContainsKey(dwg.DesignerID))
                            {
                                frescoPinsByDrawing[dwg.DesignerID].AddRange(productInserts);
                            }
                            else
                            {
                                frescoPinsByDrawing[dwg.DesignerID] = productInserts.ToList();
                            }
                        }
                    }
                }

                //collect the connection nodes of those frescos
                List<ConnectionNode> frescoNodesOnCat5Networks = new List<ConnectionNode>();
                foreach (int dwgID in frescoPinsByDrawing.Keys)
                {
                    if (DrawingProductLookup.ContainsKey(dwgID))
                    {
                        foreach (ProductInsert pin in frescoPinsByDrawing[dwgID])
                        {
                            if (DrawingProductLookup[dwgID].ContainsKey(pin.ID))
                            {
                                frescoNodesOnCat5Networks.AddRange(DrawingProductLookup[dwgID][pin.ID]);
                            }
                        }
                    }
                }

                foreach (ConnectionNode cNode in frescoNodesOnCat5Networks)
                {                    
                    // Only the upper node of such a pair is reported. Example: a chain A→B→C of
                    // matching products on the default wire reports A and B but not C, since
                    // nothing matching lies below C.
                    if (WalkDownLookingForProductOnWire(cNode, fresco7tsns, project.ProductSchedule.GetDefaultWireType().ID) == true)
                    {
                        AuditMessage m = new AuditMessage(IDs.GetNewID(), "Fresco on Fresco via CAT5", cNode.DrawingID, new List<Drawing.Entity>() { cNode.Product });
                        m.Description = "Cannot be on CAT5 network of another Fresco";
                        m.Type = AuditMessage.MessageType.Error;
                        messages.Add(m);
                    }
                }

                if (messages.Count > 0)
                {
                    Messages.AddRange(messages);
                    // Adds a second group also named "Fresco" rather than joining the one from
                    // FrescoOnBridge.
                    MessageGroups.Add(new AuditGroup("Fresco", messages));
                }
            }
        }
        #endregion

        /// <summary>
        /// Climbs Parent links and returns true at the first ancestor found in SystemBridges. start
        /// itself is not tested, and a root returns false. Each level scans the whole list, so the
        /// cost is depth times list size.
        /// </summary>
        private bool bridgeUp(ConnectionNode start)
        {
            if (start.Parent != null)
            {
                if (SystemBridges.Contains(start.Parent))
                {
                    return true;
                }
                return bridgeUp(start.Parent);
            }
            return false;
        }
        /// <summary>
        /// Depth-first search over all descendants that returns true at the first one found in
        /// SystemBridges; a leaf returns false.
        /// </summary>
        private bool bridgeDown(ConnectionNode start)
        {
            foreach (ConnectionNode node in start.Children)
            {
                if (SystemBridges.Contains(node))
                {
                    return true;
                }
                //Test child layers
                if (bridgeDown(node))
                {
                    return true;
                }
            }
            return false;
        }       
        /// <summary>
        /// Depth-first search over the descendants of start, not start itself. A node matches when
        /// its wire type equals wireTypeID and its product ID is in productIDs. The walk keeps
        /// descending through nodes on other wire types, so a match can sit below a different wire.
        /// Nodes without a product never match.
        /// </summary>
        private bool WalkDownLookingForProductOnWire(ConnectionNode start, List<int> productIDs, int wireTypeID)
        {            
            foreach (ConnectionNode node in start.Children)
            {
                if (node.WireTypeID == wireTypeID)
                {
                    foreach (int pID in productIDs)
                    {
                        //need to compare product ID  to the list of fresco products (all models)
                        if (node.Product?.ProductID == pID)
                        {
                            return true;
                        }
                    }
                }
                //Test child layers
                if (WalkDownLookingForProductOnWire(node, productIDs, wireTypeID))
                {
                    return true;
                }
            }
            return false;
        }

        #region BUS POWER

        //Start at Root nodes
        //Go to each nodes children and gather power
        //Start at each leaf node
        //return downwards figuring out sum of the load from the node below it
        //Add that load to the loads of every parent ndoe above it
        //any places which go negative are a failure
        //A reduction is including the current device

        private void BusPowerTest()
        {
            // Checks bus supply in each default-wire tree. DownstreamAdd logs what each node
            // supplies and lists the suppliers. DownstreamSubtract then pushes each supplier's
            // figure down to its descendants, and UpstreamSubtract pushes it up to its ancestors;
            // each node adds its own negative draw and the result is floored at zero. The two sums
            // are added per node, consuming nodes whose total is not above zero are grouped into
            // connected runs, and each run becomes one "Low Power" error.
            List<AuditMessage> messages = new List<AuditMessage>();

            // Supply logged per node ID for the downward and upward passes. Both logs get the same
            // figure, because GetBusPowerSupplied returns equal values for either direction.
            Dictionary<int, double> loggerDown = new Dictionary<int, double>();
            Dictionary<int, double> loggerUp = new Dictionary<int, double>();

            // Results per node ID: remaining supply reached from above, supply reached from below,
            // and their sum.
            Dictionary<int, double> sumDown = new Dictionary<int, double>();
            Dictionary<int, double> sumUp = new Dictionary<int, double>();
            Dictionary<int, double> totals = new Dictionary<int, double>();


            //walk down from the roots
            List<ConnectionNode> downStream = new List<ConnectionNode>();
            List<ConnectionNode> upStream = new List<ConnectionNode>();
            foreach (ConnectionNode root in ConnectionMgr.ConnectionTree)
            {
                //only check runs on the default wire type
                if (root.WireTypeID == project.ProductSchedule.GetDefaultWireType().ID)
                {
                    // Fills both logs for every node in the tree and lists suppliers in preorder,
                    // parents before children.
                    DownstreamAdd(root, loggerDown, loggerUp, downStream, upStream);
                }
            }

            //figure out the down stream power usage
            foreach (var n in downStream)
            {
                // Preorder means an upper supplier's walk reaches any supplier below it first, so
                // the lower supplier is skipped here and keeps the value it inherited from above.
                if (sumDown.ContainsKey(n.ID) == false)
                {
                    DownstreamSubtract(n, -1, loggerDown, sumDown);
                }
            }

            // Reversing puts later-visited, deeper suppliers first, so their upward walks run
            // before those of the suppliers above them. Suppliers already reached by an earlier
            // walk are skipped.
            upStream.Reverse();
            foreach (var n in upStream)
            {
                if (sumUp.ContainsKey(n.ID) == false)
                {
                    UpstreamSubtract(n, -1, loggerUp, sumUp);
                }
            }

            Dictionary<int, double> sumTrimUp = new Dictionary<int, double>();
            // Every node visited by DownstreamAdd has a key in loggerDown, so each node gets a
            // total, and a node reached by neither walk totals 0. Example: 37 from above and
            // nothing from below gives 37.
            foreach( var key in loggerDown.Keys)
            {
                totals[key] = 0;
                sumTrimUp[key] = 0;
                if (sumDown.ContainsKey(key))
                {
                    sumTrimUp[key] = sumDown[key];
                    totals[key] += sumDown[key];
                }
                if (sumUp.ContainsKey(key))
                {
                    totals[key] += sumUp[key];
                    sumTrimUp[key] += sumUp[key];
                }
                // Only nodes whose combined total is zero or less stay in sumTrimUp, and BuildRuns
                // treats these as the candidates lacking power.
                if(sumTrimUp.ContainsKey(key) && sumTrimUp[key] > 0)
                {
                    sumTrimUp.Remove(key);
                }
            }


            //group the nodes lacking power into connected runs
            List<HashSet<ConnectionNode>> createdRuns = BuildRuns(sumTrimUp, totals);
            foreach (HashSet<ConnectionNode> run in createdRuns)
            {                
                var prodList = GetRunProducts(run);
                var firstNode = run.FirstOrDefault();
                if (firstNode != null)
                {
                    // One error per run. Its drawing is taken from whichever node the set
                    // enumerates first, and its entities are the run's products.
                    AuditMessage n = new AuditMessage(IDs.GetNewID(), "Low Power", firstNode.DrawingID, prodList);
                    n.Description = $"Bus Power Below 3mA";
                    n.Type = AuditMessage.MessageType.Error;
                    messages.Add(n);
                }
            } 
            
            if (messages.Count > 0)
            {
                Messages.AddRange(messages);
                MessageGroups.Add(new AuditGroup("Bus Power", messages));
            }
        }

        private void AverageForRun(HashSet<ConnectionNode> nodes, Dictionary<int, double> total)
        {
            double sum = 0;
            int count = 0;
            foreach (ConnectionNode node in nodes)
            {
                if (total.ContainsKey(node.ID))
                {
                    sum += total[node.ID];
                    count++;
                }
            }
        }
        #region Run Creation

        /// <summary>
        /// For each candidate node ID, keeps nodes that draw bus power (consumption below zero) and
        /// whose total is under 3, and groups them with AddToRun. Suppliers and nodes that draw
        /// nothing are never reported, even with no supply. IDs the connection manager cannot
        /// resolve are skipped.
        /// </summary>
        private List<HashSet<ConnectionNode>> BuildRuns(Dictionary<int, double> negativeLevels, Dictionary<int, double> totals)
        {
            List<HashSet<ConnectionNode>> createdRuns = new List<HashSet<ConnectionNode>>();
            //build Runs
            foreach (var key in negativeLevels.Keys)
            {
                ConnectionNode cN = ConnectionMgr.FindConnectionByID(key);
                if (cN != null)
                {
                    double powerConsumed = GetBusPowerConsumed(cN.Product.ProductID);
                    if (powerConsumed < 0 && totals[cN.ID] < 3)
                    {
                        AddToRun(createdRuns, cN);
                    }
                }
            }
            return createdRuns;
        }

        /// <summary>
        /// Puts node into the first run that already holds its parent or one of its children;
        /// otherwise it starts a new run with the node. Returns whether the node joined an existing
        /// run. A node goes into only one run and runs are not merged afterwards, so the grouping
        /// depends on the order in which candidates arrive.
        /// </summary>
        private bool AddToRun(List<HashSet<ConnectionNode>> runs, ConnectionNode node)
        {
            foreach (var run in runs)
            {
                if (node.Parent != null && run.Contains(node.Parent))
                {
                    run.Add(node);
                    return true;
                }
                else
                {
                    foreach (ConnectionNode child in node.Children)
                    {
                        if (run.Contains(child))
                        {
                            run.Add(node);
                            return true;
                        }
                    }
                }
            }
            HashSet<ConnectionNode> set = new HashSet<ConnectionNode>();
            set.Add(node);
            runs.Add(set);
            return false;
        }

        /// <summary>
        /// Collects the run's products, skipping nodes without one; the set's enumeration order
        /// decides the list order.
        /// </summary>
        private List<Drawing.Entity> GetRunProducts(HashSet<ConnectionNode> run)
        {
            List<Drawing.Entity> products = new List<Drawing.Entity>();
            foreach (var cn in run)
            {
                if (cn.Product != null)
                {
                    products.Add(cn.Product);
                }
            }
            return products;
        }
        #endregion
        /// <summary>
        /// Preorder walk that adds each node's supplied figure to both logs and lists the node as a
        /// supplier when that figure is above zero. The check below only creates the log entries;
        /// the figures are then added to them, not assigned.
        /// </summary>
        private void DownstreamAdd(ConnectionNode node, Dictionary<int, double> logDown, Dictionary<int, double> logUp, List<ConnectionNode> downStream, List<ConnectionNode> upStream)
        {            
            if (logDown.ContainsKey(node.ID) == false)
            {
                logDown[node.ID] = 0;
                logUp[node.ID] = 0;
            }
            double busPowerDown = GetBusPowerSupplied(node.Product.ProductID, true);
            logDown[node.ID] += busPowerDown;
            if (busPowerDown > 0)
            {                
                downStream.Add(node);
            }
            double busPowerUp = GetBusPowerSupplied(node.Product.ProductID, false);
            logUp[node.ID] += busPowerUp;
            if (busPowerUp > 0)
            {
                upStream.Add(node);
            }

            if (node.HasChildren)
            {
                foreach (ConnectionNode cNode in node.Children)
                {
                    DownstreamAdd(cNode, logDown, logUp, downStream, upStream);
                }
            }
        }

        /// <summary>
        /// Moves supply from a supplier down to its descendants. When lastNode is not in the log,
        /// as with the -1 used by BusPowerTest, the node's sum is its own supply plus its draw,
        /// with no cap or floor. Below that, the node's own supply plus draw is capped at 40, the
        /// parent's sum is added, and the result is floored at 0. Example: a supplier of 40 with no
        /// draw gives 40; a child drawing 3 gives 37; a grandchild drawing 7 gives 30.
        /// </summary>
        private void DownstreamSubtract(ConnectionNode node, int lastNode, Dictionary<int, double> powerLog, Dictionary<int, double> sum)
        {
            //do not test for power supply at this level
            double val = GetBusPowerConsumed(node.Product.ProductID);
            if (powerLog.ContainsKey(lastNode))
            {
                sum[node.ID] = Math.Min(40, val + powerLog[node.ID]);
                if (sum.ContainsKey(lastNode))
                {
                    sum[node.ID] += sum[lastNode];
                }
                sum[node.ID] = Math.Max(sum[node.ID], 0);
            }
            else
            {
                sum[node.ID] = val + powerLog[node.ID];
            }
            if (node.HasChildren)
            {
                foreach (ConnectionNode cNode in node.Children)
                {
                    DownstreamSubtract(cNode, node.ID, powerLog, sum);
                }
            }
        }

        /// <summary>
        /// Same arithmetic as DownstreamSubtract, but it moves up through Parent links and adds the
        /// sum of the child it came from. The start branch is taken when lastNode has no sum yet,
        /// as with -1. Example: a supplier of 40 below a root that draws 3 gives the root min(40,
        /// -3) + 40 = 37. Each walk goes to the top of the tree and overwrites any sums already set
        /// on the way.
        /// </summary>
        private void UpstreamSubtract(ConnectionNode node, int lastNode, Dictionary<int, double> powerLog, Dictionary<int, double> sum)
        {
            //do not test for power supply at this level
            double val = GetBusPowerConsumed(node.Product.ProductID);
            if (sum.ContainsKey(lastNode))
            {
                sum[node.ID] = Math.Min(40, val + powerLog[node.ID]);
                if (sum.ContainsKey(lastNode))
                {
                    sum[node.ID] += sum[lastNode];
                }
                sum[node.ID] = Math.Max(sum[node.ID], 0);
            }
            else
            {
                sum[node.ID] = val + powerLog[node.ID];
            }
            if (node.Parent != null)
            {
                UpstreamSubtract(node.Parent, node.ID, powerLog, sum);
            }
        }

        private void UpstreamAdd(ConnectionNode node, Dictionary<int, double> powerLog, List<ConnectionNode> upStream)
        {
            double val = GetBusPowerSupplied(node.Product.ProductID, true);
            powerLog[node.ID] += val;
            if (val > 0)
            {
                //this caps the amount of power one can accept which is 80
                powerLog[node.ID] = Math.Min(powerLog[node.ID], 80);

                if (!upStream.Contains(node))
                {
                    upStream.Add(node);
                }
            }            
            if (node.Parent != null)
            {
                UpstreamAdd(node.Parent, powerLog, upStream);
            }
        }

        /// <summary>
        /// Returns the supply figure for a product. It is 0 when the product is missing from the
        /// schedule, not enabled, or an emergency product, and 5 for any other luminaire. Catalogs
        /// starting with one of the listed prefixes give 40 unless the catalog contains "er".
        /// Everything else gives 0. The downStream flag does not change the result.
        /// </summary>
        private double GetBusPowerSupplied(int productID, bool downStream)
        {
            
            Product p = project.ProductSchedule.GetProduct(productID);
            if (p != null)
            {
                if (p.IsnLightEnabled() == true)
                {
                    if (p.IsEmergency)
                    {
                        return 0;
                    }
                    else
                    {
                        if (p.Type == Product.ObjectType.Luminaire)
                        {
                            return downStream ? 5 : 5;
                        }
                        string lowerPath = p.Catalog.ToLower();

                        // Checked before the prefix list, so a catalog containing this text
                        // without " bp" supplies 0 even though it also starts with a supplying
                        // prefix.
                        if (lowerPath.Contains("npp20 pl") && !lowerPath.Contains(" bp"))
                        { 
                            return 0;
                        }
                        if (lowerPath.StartsWith("npp") ||
                            lowerPath.StartsWith("nps") ||
                            lowerPath.StartsWith("npanel") ||
                            lowerPath.StartsWith("arp") ||
                            lowerPath.StartsWith("fcs 7tsn"))
                        {
                            //this is meant to deal with npp20 XX er URC BP which does not supply power
                            if (lowerPath.Contains("er"))
                            {
                                return 0;
                            }
                            return 40;
                        }                        
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Returns a product's draw as a negative number, or 0. Missing, not-enabled and
        /// network-level products draw 0. Luminaires draw 3 only when they are emergency products,
        /// the first prefix list draws 0, a few other prefixes have fixed draws of 7, 4, 5 or 2,
        /// and any other enabled product draws 3. The network-level test comes first, so it wins
        /// over every prefix.
        /// </summary>
        private double GetBusPowerConsumed(int productID)
        {
            Product p = project.ProductSchedule.GetProduct(productID);
            if (p != null)
            {
                if (p.IsnLightEnabled() == true)
                {
                    string lowerPath = p.Catalog.ToLower();
                    if (p.IsNetworkLevel())
                    {
                        return 0;
                    }
                    if (p.Type == Product.ObjectType.Luminaire)
                    {
                        if (p.IsnLightEnabled() && p.IsEmergency == true)
                        {
                            return -3;
                        }
                        return 0;
                    }
                    if (lowerPath.StartsWith("npp") ||
                        lowerPath.StartsWith("nps") ||
                        lowerPath.StartsWith("npanel"))
                    {
                        return 0;
                    }
                    // Prefixes are matched with StartsWith on the lowercased catalog, so each
                    // prefix, including any space inside it, must appear exactly at the start.
                    if (lowerPath.StartsWith("nsp5 pcd") || lowerPath.StartsWith("nio bt"))
                    {
                        return -7;
                    }
                    if (lowerPath.StartsWith("nsp16"))
                    {
                        return -4;
                    }
                    if (lowerPath.StartsWith("npod"))
                    {
                        return -5;
                    }
                    if (lowerPath.StartsWith("nar40"))
                    {
                        return -2;
                    }
                    // Default draw for any enabled product not matched by a rule above.
                    return -3;
                }
            }
            return 0;
        }

        #endregion
    }
}
