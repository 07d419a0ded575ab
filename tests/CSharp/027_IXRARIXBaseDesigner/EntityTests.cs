/*
 * Tests the drawing entities of the EntityManager. One test builds one of each kind, including a
 * layer, a room, a product insert, a PDF background and a block insert, and round-trips them
 * through ToByteArray and byteToObject. It then compares their types and key values. Other tests
 * draw entities with ToGDI and check for drawing errors and a non-blank thumbnail, check that a
 * clipped block is drawn at its basepoint, and check polyline crossing and the removal of repeated
 * vertices.
 */
using System.Drawing;
using System.Linq;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using Xunit;
using Rectangle = IXRARIX.BaseDesigner.Drawing.Rectangle;

namespace CYRINO.Tests.BaseDesigner
{
    [Collection("IXRARIX.BaseDesigner")]
    public class EntityTests
    {
        /// <summary>
        /// Every test point lies in the z = 0 plane.
        /// </summary>
        static Vector3 V(double x, double y) => new Vector3(x, y, 0);

        [Fact]
        public void EntitiesSurviveProtobufRoundTrip()
        {
            var project = TestProject.Create(TestProject.NewFolder());
            EntityManager em = TestProject.AddLayout(project, 1, 11).EntManager;
            var lum = project.ProductSchedule.AddNewScheduleItem(project.ProductSchedule.CreateLuminaire("A"));
            Layer layer = em.Layers.AddLayer("Walls");
            // The line from (0,0) to (4,3) is 5 long and sits on the Walls layer, which the
            // asserts use to find it after the round trip.
            em.CreateLine(new[] { V(0, 0), V(4, 3) }, Color.Red, null, layer.ID);
            em.CreateArc(V(1, 1), 2, 0, 90);
            em.CreatePolygon(new[] { V(0, 0), V(1, 0), V(1, 1) });
            em.CreateRectangle(V(5, 5), 2, 3);
            em.CreateText(V(1, 2), "hello");
            em.CreateSpline(new[] { V(0, 0), V(3, 3) });
            em.CreatePoint(V(2, 2), IXRARIX.BaseDesigner.Drawing.Point.PointStyle.CROSS);
            em.CreateRoom(new[] { V(0, 0), V(10, 0), V(10, 10), V(0, 10) }, em.NextDefaultRoomName());
            em.AddProductLocation(new Vector3(3, 3, 9), lum);
            // The PDF entity holds a 4 × 3 bitmap, and after the round trip its height must still
            // be 3.
            em.AddToManager(0, new PDF(500) { File = new Bitmap(4, 3), Filename = "plan.pdf", PageNumber = 2 }, EntityManager.Bucket.Background);
            em.AddBlockLocation(V(7, 7), em.CreateBlock(new Entity[] { new Polyline(-1, new[] { V(0, 0), V(1, 1) }) }));

            // Writing and reading use the same CurrentVersion.
            byte[] bytes = em.ToByteArray(EntityManager.CurrentVersion);
            EntityManager back = em.byteToObject(bytes, EntityManager.CurrentVersion);
            // The copy is linked back to the product schedule before its product blocks are
            // refreshed, so its product insert works again.
            back.SetProductManager(project.ProductSchedule);
            back.RefreshProductBlocks();

            // Sorted type names compare the two entity sets as multisets, whatever order they come
            // back in.
            Assert.Equal(em.GetAllEntities().Select(e => e.GetType().Name).OrderBy(n => n),
                         back.GetAllEntities().Select(e => e.GetType().Name).OrderBy(n => n));
            Polyline line = back.GetAllType<Polyline>().First(p => p.Layer == layer.ID);
            Assert.Equal(5, Vector3.Distance(line.Vertices[0], line.Vertices[1]), 6);
            Assert.Equal(Color.Red.ToArgb(), line.Color.ToArgb());
            Assert.Equal("hello", back.GetAllType<Text>().Single().Content);
            Assert.Equal("Walls", back.Layers.GetLayer(layer.ID).Name);
            Assert.Equal(new Vector3(3, 3, 9), back.Products.Single().Basepoint);
            Assert.Equal(3, back.GetAllType<PDF>().Single().File.Height);
            Spline curve = em.CreateSpline(new[] { V(0, 0), V(3, 3), V(6, 0) });
            // A spline rebuilt from CombinedKnotsCps must have the same knots as the original.
            Assert.Equal(curve.Knots, em.CreateSplinePtsAndCps(curve.CombinedKnotsCps).Knots);
        }

        [Fact]
        public void EntitiesRenderToGraphicsAndThumbnail()
        {
            var em = new EntityManager();
            Entity[] ents = { em.CreateRectangle(V(0, 0), 4, 2, Color.Black), em.CreateLine(new[] { V(-2, -1), V(2, 1) }, Color.Black),
                              em.CreateArrow(V(1, 0), V(1, 0), Color.Black), em.CreateText(V(0, 0), "T", Color.Black) };
            using (var bmp = new Bitmap(100, 100))
            using (var g = Graphics.FromImage(bmp))
            {
                var gdi = new ToGDI();
                foreach (Entity e in ents) gdi.EntityToGraphics(g, e, 10, 100);
                // On failure the message from FailedEntityMsg is shown.
                Assert.False(gdi.HasErrors, gdi.FailedEntityMsg());
            }
            Bitmap thumb = ToGDIimageHelper.CreateEntityImage(ents, 32, Color.White);
            Assert.Equal(32, thumb.Width);
            // At least one pixel of the 32 × 32 thumbnail must differ from the white background.
            Assert.Contains(Enumerable.Range(0, 32).SelectMany(x => Enumerable.Range(0, 32).Select(y => thumb.GetPixel(x, y).ToArgb())),
                            argb => argb != Color.White.ToArgb());
        }

        [Fact]
        public void ClippedBlockInsertDrawsAtItsBasepoint()
        {
            var rect = new Rectangle(1, V(0, 0), 2, 2) { Color = Color.Black };
            // The 2 × 2 rectangle is defined at the block origin and inserted at (2,2). The clip
            // square, ±1.5 around the origin, must move with it.
            var insert = new BlockInsert(2, V(2, 2), new BlockDefinition(3, new Entity[] { rect }))
            {
                ClippingPath = new Polyline(-1, new[] { V(-1.5, -1.5), V(1.5, -1.5), V(1.5, 1.5), V(-1.5, 1.5), V(-1.5, -1.5) })
            };
            using (var bmp = new Bitmap(400, 400))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                new ToGDI().EntityToGraphics(g, insert, 1, 400);
                // Distances in drawing units become pixels through the graphics DPI.
                int dpi = (int)g.DpiX;
                // The symbol's right edge lies 3 inches from the left, inside the clip moved to the insert.
                Assert.Contains(Enumerable.Range(-2, 5).Select(d => bmp.GetPixel(3 * dpi + d, 400 - 2 * dpi).ToArgb()),
                                argb => argb != Color.White.ToArgb());
            }
        }

        [Fact]
        public void OpenPolylineWhoseEndsCrossIsSelfCrossing()
        {
            // The segments (0,0)-(2,2) and (2,0)-(0,2) cross at (1,1), although the polyline is
            // open.
            Assert.True(new Polyline(-1, new[] { V(0, 0), V(2, 2), V(2, 0), V(0, 2) }).IsSelfCrossing());
            // A closed square whose last vertex repeats its first does not count as crossing
            // itself.
            Assert.False(new Polyline(-1, new[] { V(0, 0), V(2, 0), V(2, 2), V(0, 2), V(0, 0) }).IsSelfCrossing());
            var repeated = new Polyline(-1, new[] { V(0, 0), V(2, 0), V(2, 0) });
            // The duplicate (2,0) is removed, which leaves 2 of the 3 vertices.
            repeated.CleanUpRepeatedVerticies();
            Assert.Equal(2, repeated.Vertices.Length);
        }
    }
}
