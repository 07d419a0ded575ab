using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    /// <summary>
    /// A text box with its field name (such as "X :") in a label of FieldWidth on its left.
    /// </summary>
    public class SubValueTextBox : UserControl
    {
        private readonly Label label = new Label();
        public TextBox textBox = new TextBox();

        public SubValueTextBox()
        {
            label.Dock = DockStyle.Left;
            label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            textBox.Dock = DockStyle.Fill;
            textBox.BorderStyle = BorderStyle.None;
            Controls.Add(textBox);
            Controls.Add(label);
        }

        public string FieldName
        {
            get { return label.Text; }
            set { label.Text = value; }
        }

        public int FieldWidth
        {
            get { return label.Width; }
            set { label.Width = value; }
        }
    }
}
