/*
 * Dialog for editing a product's connectivity, with one WireRules row for each of six wire types
 * plus network, nLight, nLight Air and panel check boxes. SetConnectionProperties loads a
 * ConnectivityProperties into the controls. GetConnectionProperties writes them back into that
 * same object, or into a new one if none was given. Apply and Cancel only set DialogResult, so the
 * caller reads the result afterwards.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using IXRARIX.Project;
using IXRARIX.BaseDesigner.Products;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
    public partial class frmProductConnectivity : Form
    {
        /// <summary>
        /// Maps each wire type to its row. ReadForm walks every entry, and FillForm uses it to find
        /// the row for each stored rule.
        /// </summary>
        Dictionary<WireConnectionRule.ConnectionWire, WireRules> lookup;
        ConnectivityProperties connectionProps;

        public frmProductConnectivity()
        {
            InitializeComponent();
            lookup = new Dictionary<WireConnectionRule.ConnectionWire, WireRules>()
            {
                {WireConnectionRule.ConnectionWire.CAT5, ruleCAT5 },
                {WireConnectionRule.ConnectionWire.A4, ruleA4 },
                {WireConnectionRule.ConnectionWire.DMX, ruleDMX },
                {WireConnectionRule.ConnectionWire.LineVoltage, ruleLine },
                {WireConnectionRule.ConnectionWire.LowVoltage, ruleLV },
                {WireConnectionRule.ConnectionWire.USB, ruleUSB }
            };
        }

        public void SetConnectionProperties(ConnectivityProperties props)
        {
            this.connectionProps = props;
            FillForm();
        }

        public void SetPanelProperties(PanelProperties props)
        {
            // Only presence is recorded, and HasPanelProperties reads it back; a null
            // PanelProperties clears the box.
            this.chkIsPanel.Checked = props != null;
        }

        public bool HasPanelProperties { get { return chkIsPanel.Checked; } }

        public ConnectivityProperties GetConnectionProperties()
        {
            ReadForm();
            return connectionProps;
        }

        public void ApplySettings(ApplicationSettings settings)
        {
            this.BackColor = settings.BackGroundColor;
            settings.ThemeAllControls(this);
        }

        private void FillForm()
        {
            // Every row is first reset to disabled with no rule, so wire types missing from the
            // stored dictionary show unchecked with "0".
            ruleCAT5.SetWireRules(false, WireConnectionRule.ConnectionWire.CAT5, null);
            ruleA4.SetWireRules(false, WireConnectionRule.ConnectionWire.A4, null);
            ruleDMX.SetWireRules(false, WireConnectionRule.ConnectionWire.DMX, null);
            ruleLine.SetWireRules(false, WireConnectionRule.ConnectionWire.LineVoltage, null);
            ruleLV.SetWireRules(false, WireConnectionRule.ConnectionWire.LowVoltage, null);
            ruleUSB.SetWireRules(false, WireConnectionRule.ConnectionWire.USB, null);

            if (connectionProps != null && connectionProps.WireConnectionRules != null)
            {
                foreach (WireConnectionRule.ConnectionWire ct in connectionProps.WireConnectionRules.Keys)
                {
                    // Each stored key must be one of the six types in lookup, or the indexer
                    // throws KeyNotFoundException.
                    lookup[ct].SetWireRules(true, ct, connectionProps.WireConnectionRules[ct]);
                }
            }

            if (connectionProps != null)
            {
                chkIsNetwork.Checked = connectionProps.IsNetworkLevel;
                chkIsNLight.Checked = connectionProps.IsnLight;
                chkIsNLightAir.Checked = connectionProps.IsnLightAir;
            }
        }

        private void ReadForm()
        {
            if (connectionProps == null) { connectionProps = new ConnectivityProperties(); }
            // A new dictionary replaces the old one, so an unchecked row drops its wire type
            // entirely. For example, if CAT5 and DMX were stored and DMX is unchecked, only CAT5
            // remains.
            connectionProps.WireConnectionRules = new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>();
            foreach (WireConnectionRule.ConnectionWire ct in lookup.Keys)
            {
                // GetWireRule runs the row's ReadForm. It returns null for an unchecked row and
                // otherwise a rule holding the parsed count.
                WireConnectionRule rule = lookup[ct].GetWireRule();
                if (rule != null)
                {
                    connectionProps.WireConnectionRules[ct] = rule;
                }
            }
            connectionProps.IsNetworkLevel = chkIsNetwork.Checked;
            connectionProps.IsnLight = chkIsNLight.Checked;
            connectionProps.IsnLightAir = chkIsNLightAir.Checked;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes a form shown with ShowDialog; neither button reads the
            // controls itself.
            this.DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }
    }
}
