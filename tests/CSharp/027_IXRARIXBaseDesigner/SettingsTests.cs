/*
 * Tests settings persistence. ApplicationSettings is saved to XML without the user name in plain
 * text and opened again with the user, print and recent-file values unchanged. Favorite schedules
 * are exported from one project as a zip and imported into another. Revision history is saved and
 * reopened, and revision IDs and letters are checked. The sequence-of-operations manager's space
 * table is checked, along with its unsaved flag through edits and Cancel.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.Project;
using Xunit;

namespace CYRINO.Tests.BaseDesigner
{
    [Collection("IXRARIX.BaseDesigner")]
    public class SettingsTests
    {
        [Fact]
        public void ApplicationSettingsSaveAndOpenWithEncryptedUser()
        {
            // NewFolder ends with a separator, so the file name is appended directly.
            string file = TestProject.NewFolder() + "settings.xml";
            using (var form = new Form())
            {
                var ui = new AppUIController(null, null);
                var settings = new ApplicationSettings(form, ui);
                settings.User.UserName = "alice";
                settings.User.AgencyName = "North Agency";
                settings.User.VisualUserID = 42;
                settings.User.SelectionColor = System.Drawing.Color.Blue;
                settings.DefaultPrintSettings.MarginTop = 40;
                settings.RecentFiles.Add("plan.vlp");
                settings.Save(file);
                // The saved file must not contain the user name as plain text.
                Assert.DoesNotContain("alice", File.ReadAllText(file));

                var back = new ApplicationSettings(form, ui);
                back.Open(file);
                Assert.Equal("alice", back.User.UserName);
                Assert.Equal("North Agency", back.User.AgencyName);
                Assert.Equal(42, back.User.VisualUserID);
                Assert.Equal(System.Drawing.Color.Blue.ToArgb(), back.User.SelectionColor.ToArgb());
                Assert.Equal(40, back.DefaultPrintSettings.MarginTop);
                // The unit is switched to metric before the pixel-to-distance check.
                back.DefaultPrintSettings.UnitOfMesaure = IXRARIX.Print.PrintSettings.UOMs.Metric;
                Assert.Equal(51, back.DefaultPrintSettings.GetDistanceFromPixels(2));
                Assert.Equal(new[] { "plan.vlp" }, back.RecentFiles);
            }
        }

        [Fact]
        public void FavoritesExportAndImportAsZip()
        {
            Project source = TestProject.Create(TestProject.NewFolder());
            var pm = new ProductManager(source);
            Product fav = pm.AddNewScheduleItem(pm.CreateLuminaire("F"));
            fav.Catalog = "FAV-1";
            // The schedule is added as the favorite group "Offices", then saved and exported to a
            // zip in another folder.
            source.FavManager.AddSchedule("Offices", pm);
            source.FavManager.SaveFavorites();
            string zip = TestProject.NewFolder() + "favorites.zip";
            source.FavManager.ExportFavorites(zip);

            Project target = TestProject.Create(TestProject.NewFolder());
            // A separate project imports the zip and must see the same group and catalog.
            target.FavManager.ImportFavorites(zip);
            Assert.Equal(new[] { "Offices" }, target.FavManager.GetGroups());
            Assert.Equal("FAV-1", target.FavManager.UserFavorties["Offices"].GetSchedule(Product.ObjectType.Luminaire).Single().Catalog);
        }

        [Fact]
        public void RevisionHistoryAndSequenceOfOperationsTables()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            project.Properties.CurrentUser = "bob";
            // Each revision records the project's CurrentUser as By.
            project.History.AddHistory("first issue");
            string file = project.Properties.ProjectDataPath + "history.xml";
            // The data folder is created before Save writes history.xml into it.
            Directory.CreateDirectory(project.Properties.ProjectDataPath);
            project.History.Save(file);
            var back = new RevisionHistory(project);
            back.Open(file);
            Assert.Equal("first issue", back.Revisions.Single().Summary);
            Assert.Equal("bob", back.Revisions.Single().By);
            project.History.AddHistory("second issue");
            // After revision 0 is removed, the third revision still gets an ID of its own, so the
            // two left are distinct.
            project.History.RemoveRevision(0);
            project.History.AddHistory("third issue");
            Assert.Equal(2, project.History.Revisions.Select(r => r.ID).Distinct().Count());
            // Revisions are appended until there are 29, which the next assert reads as rev "AD".
            while (project.History.Revisions.Count < 29)
                project.History.AppendHistoryStateDuringSave();
            Assert.Equal("AD", project.History.GetCurrentRev());

            var table = project.SOOManager.GetSpaceConfigurationsDataTable();
            // The default table has 24 space configurations, and the first is "Private Offices".
            Assert.Equal(24, table.Rows.Count);
            Assert.Equal("Private Offices", table.Rows[0]["Name"]);
            Assert.True(project.SOOManager.IsSaved());
            project.SOOManager.SetSpaceConfigurationNotesById(0, "dim to 50%");
            Assert.False(project.SOOManager.IsSaved());
            // Cancel drops the edited note and marks the manager as saved again, and the next edit
            // marks it as unsaved.
            project.SOOManager.Cancel();
            Assert.True(project.SOOManager.IsSaved());
            project.SOOManager.SetSpaceConfigurationNotesById(0, "dim to 20%");
            Assert.False(project.SOOManager.IsSaved());
        }
    }
}
