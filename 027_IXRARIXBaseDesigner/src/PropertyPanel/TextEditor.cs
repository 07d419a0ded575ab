/*
 * A modal dialog for editing a long text value: a multi-line, vertically scrolling text box fills
 * the window above a 28-pixel strip holding OK and Cancel. Callers set Value before showing it and
 * read Value back once ShowDialog returns OK.
 */
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    /// <summary>
    /// Dialog for editing a long text value over several lines.
    /// </summary>
    public class TextEditor : Form
    {
        private readonly TextBox txtValue = new TextBox();

        public TextEditor()
        {
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            Panel buttons = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            buttons.Controls.Add(btnOK);
            buttons.Controls.Add(btnCancel);
            txtValue.Multiline = true;
            txtValue.ScrollBars = ScrollBars.Vertical;
            txtValue.Dock = DockStyle.Fill;
            // The text box is added before the button panel, and WinForms docks the last-added
            // control first, so the bottom strip is laid out first and the text box fills what
            // remains.
            Controls.Add(txtValue);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Text = "Edit Text";
            ClientSize = new System.Drawing.Size(400, 240);
        }

        public string Value
        {
            get { return txtValue.Text; }
            set { txtValue.Text = value; }
        }
    }
}
