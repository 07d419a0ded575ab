/*
 * Exercises base-designer UI pieces against a temp project built by TestProject. One test places a
 * luminaire in two layouts that also hold rooms, then checks the schedule designer's Excel export.
 * The other types into a coordinate row's Y box and checks that the point entity moves.
 */
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.PropertyPanel;
using IXRARIX.BaseDesigner.SidePanels;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.ScheduleDesigner;
using IXRARIX.Project;
using Xunit;

namespace CYRINO.Tests.BaseDesigner
{
    /// <summary>
    /// Tests in this named collection run one at a time rather than in parallel with each other.
    /// </summary>
    [Collection("IXRARIX.BaseDesigner")]
    public class UITests
    {
        /// <summary>
        /// Subclass that lets the test reach ExcelExport through a public Export method; it passes
        /// null as the design and 66 as the id.
        /// </summary>
        class Schedule : BaseScheduleDesigner
        {
            public Schedule(Project p) : base("Schedule", "", 66, null, p) { }
            public void Export(string file) { ExcelExport(file, false); }
        }

        [Fact]
        public void ScheduleDesignerBuildsAndExportsToExcel()
        {
            string root = TestProject.NewFolder();
            Project project = TestProject.Create(root);
            var layout = TestProject.AddLayout(project, 6, 67);
            Product lum = project.ProductSchedule.AddNewScheduleItem(project.ProductSchedule.CreateLuminaire("L1"));
            lum.Catalog = "DOWN-6";
            lum.Manufacturer = "Lights Inc";
            var layout2 = TestProject.AddLayout(project, 7, 68);
            layout.EntManager.CreateRoom(new[] { new Vector3(0, 0, 0), new Vector3(9, 0, 0), new Vector3(9, 9, 0), new Vector3(0, 9, 0) }, "Lobby");
            // The placement at x=1, y=1 lies inside the 0..9 square of Lobby.
            layout.EntManager.AddProductLocation(new Vector3(1, 1, 9), lum);
            layout2.EntManager.AddProductLocation(new Vector3(4, 1, 9), lum);
            // IDs are counted per drawing: made after the insert, Hall's ID differs from Lobby's.
            layout2.EntManager.CreateRoom(new[] { new Vector3(0, 0, 0), new Vector3(9, 0, 0), new Vector3(9, 9, 0), new Vector3(0, 9, 0) }, "Hall");

            using (var schedule = new Schedule(project))
            {
                Assert.Equal("schedule", schedule.DesignerName);
                Assert.Equal(16, schedule.DesignerIcon16.Width);
                schedule.Export(root + "schedule.xls");
            }
            // The export is read back as text and matched against fragments of its spreadsheet
            // XML.
            string xml = File.ReadAllText(root + "schedule.xls");
            Assert.Contains("DOWN-6", xml);
            Assert.Contains("Lights Inc", xml);
            // The luminaire is placed once in each of the two layouts, so its quantity cell holds
            // the number 2.
            Assert.Contains("ss:Type=\"Number\">2<", xml);
            // Rooms from both layouts that hold a placement are joined into one cell.
            Assert.Contains("Lobby, Hall", xml);
        }
    
        [Fact]
        public void CoordinateRowWritesTypedValueToEntity()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var layout = TestProject.AddLayout(project, 7, 77);
            project.settings = new ApplicationSettings(layout, project.UI);
            var pt = layout.EntManager.CreatePoint(new Vector3(1, 2, 3), IXRARIX.BaseDesigner.Drawing.Point.PointStyle.DOT);
            layout.PropertyPanel = new BasePropertiesPanel(layout) { SelectedEntities = new Entity[] { pt } };

            var row = new CoordProperty(layout, TypeDescriptor.GetProperties(pt)["Location"], pt);
            row.RenderPropertyValue(pt.Location, true);
            // The X box is found first, so boxes[0] is X and boxes[1] is Y; each SubValueTextBox
            // is unwrapped to its inner TextBox.
            TextBox[] boxes = row.Controls.Find("txtX", true).Concat(row.Controls.Find("txtY", true))
                .Cast<SubValueTextBox>().Select(b => b.textBox).ToArray();
            Assert.Equal("1", boxes[0].Text);
            boxes[1].Text = "7.5";
            Assert.True(row.HasPropertyChanges(false));
            // Only Y changes, so the point goes from (1, 2, 3) to (1, 7.5, 3).
            Assert.Equal(new Vector3(1, 7.5, 3), pt.Location);
        }
    }
}
