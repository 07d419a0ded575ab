/*
 * Tests the project's connection tree. Product inserts on a layout are linked by spline wires with
 * AddConnections2, which returns the chain's last node. The tests read cable lengths, wire
 * schedules and audit messages from that chain. They also check which drawings are reported as
 * changed when chain parts are deleted. Two further tests cover a panel relay column's row
 * bookkeeping and the connectivity limits derived from a product's catalog.
 */
using System.Collections.Generic;
using System.Linq;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;
using Xunit;

namespace CYRINO.Tests.BaseDesigner
{
    [Collection("IXRARIX.BaseDesigner")]
    public class ConnectionTests
    {
        [Fact]
        public void WiredControlsGiveCableScheduleAndAudit()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var layout = TestProject.AddLayout(project, 3, 33);
            ProductManager pm = project.ProductSchedule;
            Product a = pm.AddNewScheduleItem(pm.CreateControl("A"));
            Product b = pm.AddNewScheduleItem(pm.CreateControl("B"));
            a.Catalog = "NCM 9";
            b.Catalog = "NPODM";
            var em = layout.EntManager;
            ProductInsert pa = em.AddProductLocation(new Vector3(0, 0, 9), a);
            ProductInsert pb = em.AddProductLocation(new Vector3(30, 40, 9), b);
            int cat5 = pm.GetDefaultWireType().ID;
            // The inserts sit at (0,0,9) and (30,40,9), so the single wire between them spans a
            // 3-4-5 triangle of length 50.
            var wires = new List<Spline> { em.CreateSplineWire(pa.Basepoint, pb.Basepoint, true, 1, null) };
            var reversed = new List<Entity>();

            // The node returned hangs under pa, so the chain runs from the first insert in the
            // array.
            ConnectionNode node = project.Connections.AddConnections2(new[] { pa, pb }, wires, layout.DesignerID, cat5, ref reversed);

            Assert.Equal(pa.ID, node.Parent.Product.ID);
            Assert.Equal(50, node.LinearDistance, 6);
            ProductCount cable = project.Connections.WireSchedule2(true).Single();
            // The schedule groups cable by run length, and its only key is the 50-unit run.
            Assert.Equal(50, cable.QuantityDetail.Keys.Single());
            List<AuditMessage> audit = new ConnectionAudit(project).PerformAudit();
            Assert.Contains(audit, m => m.Title == "Low Power");
            node.Parent.DrawingID = layout.DesignerID + 1; // the chain comes in from another drawing
            // Once the parent sits in another drawing, the 50-unit run with 2.0 comes to 100 on
            // this layout's schedule.
            Assert.Equal(100, project.Connections.WireSchedule(true, 2.0, layout.DesignerID).Single().Quantity);
            project.Connections.SetConnectionTree(new Connection(project), layout);
            // Setting a fresh Connection as the tree drops every node that was built earlier.
            Assert.Null(project.Connections.FindConnectionByID(node.ID));
        }

        [Fact]
        public void DeletingChainPartsKeepsTreeAndChanges()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var layout = TestProject.AddLayout(project, 3, 33);
            var other = TestProject.AddLayout(project, 4, 34);
            ProductManager pm = project.ProductSchedule;
            Product a = pm.AddNewScheduleItem(pm.CreateControl("A"));
            a.Catalog = "NPODM";
            var em = layout.EntManager;
            // Three inserts of the same product are placed 30 units apart on the x axis.
            ProductInsert[] p = { em.AddProductLocation(new Vector3(0, 0, 9), a), em.AddProductLocation(new Vector3(30, 0, 9), a), em.AddProductLocation(new Vector3(60, 0, 9), a) };
            // The wires link p[0] to p[1] and p[1] to p[2], so the chain runs in array order.
            var wires = new List<Spline> { em.CreateSplineWire(p[0].Basepoint, p[1].Basepoint, true, 1), em.CreateSplineWire(p[1].Basepoint, p[2].Basepoint, true, 1) };
            var reversed = new List<Entity>();
            ConnectionNode last = project.Connections.AddConnections2(p, wires, 33, pm.GetDefaultWireType().ID, ref reversed);
            em.CreateSplineWire(p[0].Basepoint, p[1].Basepoint, true, 1).ConnectionID = last.Parent.ID; // a second wire piece
            // Deleting the middle insert re-links the last node to p[0], so the tree stays whole.
            project.Connections.WireDeleted(new Entity[] { p[1] }, 33);
            Assert.Equal(p[0].ID, last.Parent.Product.ID);

            last.Parent.DrawingID = 34; // the chain comes in from the other drawing
            em.CreateSplineWire(p[0].Basepoint, p[2].Basepoint, true, 1).ConnectionID = last.ID;
            // The bridge wire lies in drawing 34 but belongs to the same node as the wire in
            // drawing 33.
            Spline bridge = other.EntManager.CreateSplineWire(p[0].Basepoint, p[2].Basepoint, true, 1);
            bridge.ConnectionID = last.ID;
            // Deleting a wire in drawing 34 reports drawing 33 as changed too, because the node
            // also has a wire there.
            Assert.Contains(33, project.Connections.WireDeleted(new Entity[] { bridge }, 34).ChangedDesigns);
        }

        [Fact]
        public void PanelColumnTakesARowThatFillsItsFreeSpace()
        {
            var col = new PanelScheduleInfo.RelayColumn(3, "A", PanelScheduleInfo.RelayColumn.NumberType.Odd);
            col.Remove(2);
            col.Remove(1);
            // After the two removals the column has room for a two-pole row, so Add reports
            // success.
            Assert.True(col.Add(new PanelScheduleInfo.RelayRow(0) { Poles = 2 }));
            col.Remove(1);
            // ReNumber gives the one remaining relay row number 1.
            col.ReNumber();
            Assert.Equal(1, col.Relays.Single().RowNumber);
        }

        [Fact]
        public void ConnectivityRulesFollowTheCatalog()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            Product bridge = project.ProductSchedule.CreateControl("BR");
            bridge.Type = Product.ObjectType.Device;
            bridge.Manufacturer = "nLight";
            bridge.Catalog = "NBRG 8";
            // ForProduct fills in the connectivity properties from the product's type, maker and
            // catalog, which the asserts below read back.
            DetermineConnectivityProperties.ForProduct(bridge);
            Assert.Equal(7, bridge.GetProperty<ConnectivityProperties>().MaxChildren);
            Assert.True(bridge.IsNetworkLevel());
        }
    }
}
