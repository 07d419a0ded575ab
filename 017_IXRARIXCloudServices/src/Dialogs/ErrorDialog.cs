/*
 * Shows an error and its details. SetError builds a report text from the message, the exception,
 * the source, the application name and version, and the machine and OS. When a web result is
 * given, the dialog shows its friendly message and title, and a link switches between that message
 * and the full report. The constructor creates the controls, so SetError must be called after
 * construction and before the dialog is shown.
 */
using System;
using System.Text;
using System.Windows.Forms;
using IXRARIX.CloudServices.Common;
using IXRARIX.CloudServices.VisualServices;
using System.Reflection;

namespace IXRARIX.CloudServices.Dialogs
{
    /// <summary>
    /// Generic error dialog
    /// </summary>
    public partial class ErrorDialog : Form
    {
        public ErrorDialog()
        {
            InitializeComponent();
        }

        public void SetError(string message, Exception ex, string source, ApplicationState.errorResult webResult)
        {
            // The optional controls are hidden first, and only the web result branch shows them
            // again.
            this.lblErrorCode.Visible = false;
            this.lblNiceMessage.Visible = false;
            this.lnkView.Visible = false;
            this.Icon = Windows.SetFormIcon(Properties.Resources.error16);

            StringBuilder sb = new StringBuilder();
            // AppendLine adds its own newline, so each part is followed by a blank line.
            sb.AppendLine(message + Environment.NewLine);
            if (ex != null)
                sb.AppendLine("Details: " + ex.ToString() + Environment.NewLine);

            if (!string.IsNullOrEmpty(source))
                sb.AppendLine("Source: " + source + Environment.NewLine);

            // Any failure here still leaves an "Application: N/A" line, so building the report
            // goes on.
            try
            {
                string assemblyInfo = string.Format("Application: {0}, {1}",
                    Assembly.GetExecutingAssembly().GetName().Name,
                    Assembly.GetExecutingAssembly().GetName().Version);

                sb.AppendLine(assemblyInfo + Environment.NewLine);
            }
            catch (Exception)
            {
                sb.AppendLine("Application: N/A");
            }

            try
            {
                sb.AppendLine(string.Format("Device: {0}, {1}, 64 bit: {2}",
                    System.Windows.Forms.SystemInformation.ComputerName.ToString(),
                    Environment.OSVersion.ToString(),
                    Environment.Is64BitOperatingSystem.ToString()) + Environment.NewLine);
            }
            catch (Exception)
            {
                sb.AppendLine("Device: N/A");
            }

            if (webResult != null)
            {
                this.lnkView.Text = "See more info";
                this.lnkView.Visible = true;
                this.txtDetails.Visible = false;
                this.lblErrorCode.Text = "";
                this.lblNiceMessage.Visible = true;
                // The friendly label takes the text box's bounds, so it occupies the same area
                // when the details are hidden.
                this.lblNiceMessage.Bounds = this.txtDetails.Bounds;
                this.btnCopy.Visible = true;

                this.lblNiceMessage.Text = webResult.Message;

                // When there is a reference number, it is appended to the friendly text, which is
                // also copied into the details below.
                if (!string.IsNullOrEmpty(webResult.ErrorCode))
                {
                    this.lblErrorCode.Text = string.Format("Reference Number: {0}", webResult.ErrorCode);
                    this.lblNiceMessage.Text = lblNiceMessage.Text + Environment.NewLine+Environment.NewLine + lblErrorCode.Text;
                }
                      
                this.Text = webResult.Title;


                // In the web case the details start with the friendly text and then the full
                // report, so a copy to the clipboard carries both.
                this.txtDetails.Text = this.lblNiceMessage.Text + Environment.NewLine+Environment.NewLine + sb.ToString();
            }
            else
                this.txtDetails.Text = sb.ToString();

            sb = null;
        }

        private void btnCopy_Click(object sender, EventArgs e)
        {
            // The copy comes from the details box even while that box is hidden.
            Clipboard.SetText(txtDetails.Text);
           
        }

        private void lnkView_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Each click toggles which of the two views is visible and updates the link text to
            // match.
            if (this.txtDetails.Visible)
            {
                this.txtDetails.Visible = false;
                this.lblNiceMessage.Visible = true;
                this.lnkView.Text = "See more info";
            }
            else
            {
                this.txtDetails.Visible = true;
                this.lblNiceMessage.Visible = false;
                this.lnkView.Text = "See less info";
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // The Escape key also reaches this button, because it is set as the form's
            // CancelButton.
            this.Close();
        }
    }

}
