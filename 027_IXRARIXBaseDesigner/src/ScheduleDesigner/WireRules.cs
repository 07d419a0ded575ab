/*
 * Edits one wire type's connection rule with a check box and a child-count text box. SetWireRules
 * stores the flag, type and rule and shows them through FillForm, and GetWireRule pulls the edits
 * back through ReadForm before returning the rule. Unchecking keeps the stored rule until the next
 * ReadForm, which then discards it.
 */
using System;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Products;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
    public partial class WireRules : UserControl
    {
        WireConnectionRule.ConnectionWire wireType;
        WireConnectionRule wireRule;

        public WireRules()
        {
            InitializeComponent();
        }

        public bool WireIsEnabled { get; set; }

        public void SetWireRules(bool enabled, WireConnectionRule.ConnectionWire wire, WireConnectionRule rule)
        {
            WireIsEnabled = enabled;
            wireType = wire;
            wireRule = rule;
            FillForm();
        }

        public WireConnectionRule.ConnectionWire GetWireType() { return wireType; }
        public WireConnectionRule GetWireRule()
        {
            ReadForm();
            return wireRule;
        }

        public void FillForm()
        {
            chkEnabled.Checked = WireIsEnabled;
            txtNumChildren.Enabled = WireIsEnabled;
            chkEnabled.Text = wireType.ToString();
            if (WireIsEnabled)
            {
                // When the row is enabled but has no rule yet, the text box keeps whatever it
                // already shows.
                if (wireRule != null) { txtNumChildren.Text = wireRule.Count.ToString(); }
            }
            else
            {
                txtNumChildren.Text = "0";
            }
        }

        public void ReadForm()
        {
            WireIsEnabled = chkEnabled.Checked;
            if (WireIsEnabled)
            {
                if (wireRule == null)
                {
                    // A missing rule is created on first read. USB uses the one-argument
                    // constructor, and every other wire type gets Splice termination.
                    switch (wireType)
                    {
                        case WireConnectionRule.ConnectionWire.USB:
                            wireRule = new WireConnectionRule(0);
                            break;
                        default:
                            wireRule = new WireConnectionRule(0, WireConnectionRule.ConnectionTermination.Splice);
                            break;
                    }
                }
                if (wireRule != null)
                {
                    int cnt = 0;
                    // TryParse leaves cnt at 0 on failure, so text such as "abc" or an empty box
                    // saves a count of 0.
                    int.TryParse(txtNumChildren.Text, out cnt);
                    wireRule.Count = cnt;
                }
            }
            else
            {
                this.wireRule = null;
            }

        }

        /// <summary>
        /// Refills at once so the text box enables or disables along with the check box; unchecking
        /// also resets the text to "0".
        /// </summary>
        private void chkEnabled_CheckedChanged(object sender, EventArgs e)
        {
            WireIsEnabled = chkEnabled.Checked;
            FillForm();
        }
    }
}
