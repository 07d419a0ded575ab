/*
 * Drives a VisualNETDialog through a real modal show, once as Open without an owner and once as
 * Save with an owner window handle. A WinForms timer finds the dialog by its title among the open
 * forms and accepts it. The test then checks that the dialog really appeared and that the preset
 * file comes back as the chosen one.
 */
using System.Collections;
using System.IO;
using System.Windows.Forms;
using DrareVo;
using Xunit;

public class VisualNETDialogTests
{
    // The file dialog is modal: a timer ticking inside its message loop presses its Open/Save button.
    [Theory]
    [InlineData(VisualNetDialogType.Open, false)]
    [InlineData(VisualNetDialogType.Save, true)]
    public void ShowDialogOpensTheFileDialogAndReturnsTheChosenFile(VisualNetDialogType type, bool withOwner)
    {
        // A fixed folder is reused across runs, and writing plan.txt again simply overwrites it.
        string dir = Path.Combine(Path.GetTempPath(), "VisualNETDialogTests");
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "plan.txt"), "x");
        // Because the filename is preset, pressing the accept button picks plan.txt without any
        // typing.
        var dialog = new VisualNETDialog { Filter = "Text|*.txt|All|*.*", FilterIndex = 1, InitialDirectory = dir, Filename = "plan.txt", Title = "Choose a plan" };
        string title = null;
        var timer = new Timer { Interval = 200 };
        timer.Tick += (s, e) =>
        {
            // Stopping first makes sure the button is pressed only once, even if the dialog is
            // slow to close.
            timer.Stop();
            // The copy lets the loop go on while the click closes a form and changes
            // Application.OpenForms.
            foreach (Form form in new ArrayList(Application.OpenForms))
                if (form.Text == "Choose a plan") { title = form.Text; form.AcceptButton.PerformClick(); }
        };
        using (var owner = new Form())
        {
            timer.Start();
            // Passing 0 means no owner. Otherwise the owner form's handle is passed as an int.
            Assert.Equal(VisualNetDialogResult.Ok, dialog.ShowDialog(type, withOwner ? (int)owner.Handle : 0));
        }
        // title is set only inside the tick handler, so this proves the dialog was on screen while
        // the timer ran.
        Assert.Equal("Choose a plan", title);
        Assert.Equal(Path.Combine(dir, "plan.txt"), dialog.Filename);
    }
}
