/*
 * Edits a boolean property with a checkbox labelled "Yes" or "No", saving to all selected objects
 * as soon as the box is toggled. initialValue is the baseline that HasPropertyChanges compares
 * against, and RenderPropertyValue sets it before changing the box so the CheckedChanged event
 * that follows finds no change.
 */
using DevComponents.DotNetBar.Controls;
using IXRARIX.BaseDesigner;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Information;
using System.Drawing;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class BoolProperty : BaseProperty
    {
        private bool initialValue;
        public BoolProperty()
        {
            InitializeComponent();
        }

        public BoolProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            this.chkBox.Enabled = !MyProperty.ReadOnly;
            ApplyLabel(MyProperty.Name);
            Update(MyProperty.Value);
            chkBox.CheckedChanged += ChkBox_CheckedChanged;
            this.Height = 28;
        }

        /// <summary>
        /// Every toggle saves at once through HasPropertyChanges.
        /// </summary>
        private void ChkBox_CheckedChanged(object sender, EventArgs e)
        {
            this.chkBox.Text = this.chkBox.Checked ? "Yes" : "No";
            HasPropertyChanges(false);
        }

        /// <summary>
        /// For a mixed selection the box is shown unchecked with "[...]" and three-state enabled;
        /// the baseline is false, so checking the box then writes true to every selected object.
        /// </summary>
        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);
            initialValue = Convert.ToBoolean(value);
            chkBox.Checked = initialValue;
            if (allSelectionsTheSame)
            {
                this.chkBox.Text = this.chkBox.Checked ? "Yes" : "No";
            }
            else
            {
                initialValue = false;
                chkBox.Checked = false;
                chkBox.Text = "[...]";
                chkBox.ThreeState = true;
            }
        }

        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            // Writes only when the box differs from the baseline, then moves the baseline so a
            // repeated event for the same state does nothing.
            bool val = chkBox.Checked;
            if (val != initialValue)
            {
                SaveToSelectedObjects(val);
                initialValue = val;
                return true;
            }
            return false;
        }

        #region UI Members

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        #region "UI Assets"
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ToolTip toolTip1;
        private DevComponents.DotNetBar.Controls.CheckBoxX chkBox;
        #endregion

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.chkBox = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.SuspendLayout();
            // 
            // chkBox
            // 
            this.chkBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            // 
            // 
            // 
            this.chkBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkBox.Location = new System.Drawing.Point(128, 4);
            this.chkBox.Name = "chkBox";
            this.chkBox.Size = new System.Drawing.Size(158, 21);
            this.chkBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.chkBox.TabIndex = 7;
            this.chkBox.Text = "chkBox";
            // 
            // BoolProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.chkBox);
            this.Name = "BoolProperty";
            this.Size = new System.Drawing.Size(289, 27);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.chkBox, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
