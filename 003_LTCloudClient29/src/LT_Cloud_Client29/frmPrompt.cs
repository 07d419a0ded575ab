/*
 * Shows a message with up to three buttons. Log in and Try again record a keyword in resultString
 * and close with OK. Cancel or Escape closes with Cancel and leaves resultString empty. Callers
 * hide buttons through ShowLogin and ShowTryAgain before showing the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LT_Cloud_Client29
{
    /// <summary>
    /// Licence message with the choices Log in ("activate"), Try again ("retry") and Cancel ("");
    /// the choice is left in resultString.
    /// </summary>
    public class frmPrompt : Form
    {
        private readonly Label lblMessage = new Label { Name = "lblMessage", Dock = DockStyle.Fill, Padding = new Padding(12) };
        private readonly Button btnLogin = new Button { Name = "btnLogin", Text = "&Log in", AutoSize = true };
        private readonly Button btnRetry = new Button { Name = "btnRetry", Text = "&Try again", AutoSize = true };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "&Cancel", AutoSize = true, DialogResult = DialogResult.Cancel };

        /// <summary>
        /// Reads empty after Cancel, so callers can test this string alone to tell the three
        /// choices apart.
        /// </summary>
        public string resultString = "";
        public bool ShowTryAgain { get => btnRetry.Visible; set => btnRetry.Visible = value; }
        public bool ShowLogin { get => btnLogin.Visible; set => btnLogin.Visible = value; }
        public string Message { get => lblMessage.Text; set => lblMessage.Text = value; }
        public string CancelText { get => btnCancel.Text; set => btnCancel.Text = value; }

        public frmPrompt()
        {
            ClientSize = new Size(440, 160);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            // Right-to-left flow puts Cancel at the right edge, then Try again, then Log in;
            // hidden buttons take no space.
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(6) };
            buttons.Controls.AddRange(new Control[] { btnCancel, btnRetry, btnLogin });
            // The label is added before the button bar so the bar docks to the bottom and the
            // label fills the rest.
            Controls.Add(lblMessage);
            Controls.Add(buttons);
            CancelButton = btnCancel;
            btnLogin.Click += (s, e) => Choose("activate");
            btnRetry.Click += (s, e) => Choose("retry");
        }

        /// <summary>
        /// Setting DialogResult on a modal form closes it, so the keyword is stored first.
        /// </summary>
        private void Choose(string result)
        {
            resultString = result;
            DialogResult = DialogResult.OK;
        }
    }
}
