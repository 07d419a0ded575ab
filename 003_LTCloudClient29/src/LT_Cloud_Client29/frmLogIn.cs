/*
 * Collects an e-mail and password and, on Log in, calls uc.Login synchronously on the UI thread.
 * The caller must set uc, and should set Version before showing the form, since OnLoad puts it in
 * the title. Only a result of Active closes the dialog with OK. Any other result keeps it open and
 * shows the returned message, so the user can retry or cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    /// <summary>
    /// Account login: Log in sends e-mail and password through uc.Login; an active licence closes
    /// the dialog with OK and leaves it in MyLicense, any other answer is shown on the form.
    /// </summary>
    public class frmLogIn : Form
    {
        private readonly Label lblIntro = new Label { Name = "lblIntro", Location = new Point(12, 12), Size = new Size(396, 48) };
        private readonly TextBox txtEmail = new TextBox { Name = "txtEmail", Location = new Point(110, 68), Width = 298 };
        private readonly TextBox txtPassword = new TextBox { Name = "txtPassword", Location = new Point(110, 98), Width = 298, UseSystemPasswordChar = true };
        private readonly Label lblStatus = new Label { Name = "lblStatus", Location = new Point(12, 128), Size = new Size(396, 48), ForeColor = Color.DarkRed };
        private readonly Button btnLogin = new Button { Name = "btnLogin", Text = "&Log in", Location = new Point(252, 184) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "&Cancel", Location = new Point(333, 184), DialogResult = DialogResult.Cancel };

        /// <summary>
        /// Must be set before Log in is clicked, since the click handler calls uc.Login directly.
        /// </summary>
        public UserLogin_Client uc;
        public string Version = "";
        /// <summary>
        /// Set only on an active login; after Cancel it keeps whatever value it had, which is null
        /// on a fresh form.
        /// </summary>
        public License MyLicense;
        public string IntroMessage { get => lblIntro.Text; set => lblIntro.Text = value; }

        public frmLogIn()
        {
            ClientSize = new Size(420, 220);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.AddRange(new Control[] { lblIntro, new Label { Text = "E-mail", Location = new Point(12, 71), AutoSize = true }, txtEmail,
                new Label { Text = "Password", Location = new Point(12, 101), AutoSize = true }, txtPassword, lblStatus, btnLogin, btnCancel });
            // Enter triggers Log in and Escape closes the form with Cancel.
            AcceptButton = btnLogin;
            CancelButton = btnCancel;
            btnLogin.Click += btnLogin_Click;
        }

        protected override void OnLoad(EventArgs e)
        {
            // Version is read when the form loads, so setting it after the dialog is shown does
            // not change the title.
            Text = "Log in (" + Version + ")";
            base.OnLoad(e);
        }

        private void btnLogin_Click(object sender, EventArgs e)
        {
            // The wait cursor covers the blocking call; the form does not repaint until Login
            // returns.
            Cursor = Cursors.WaitCursor;
            // The e-mail is trimmed, while the password is sent as typed.
            License lic = uc.Login(txtEmail.Text.Trim(), txtPassword.Text);
            Cursor = Cursors.Default;
            // Active is the same number as Valid and VALID, so any of those results counts as
            // success.
            if (lic.Result == License.licenseResults.Active)
            {
                MyLicense = lic;
                DialogResult = DialogResult.OK;
                return;
            }
            lblStatus.Text = lic.StatusMessage;
        }
    }
}
