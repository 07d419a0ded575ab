/*
 * Edits a Font property through a size text box and a drop-down FontPanel hosted as the only
 * sub-item of the Font button. A size edit or a panel change replaces currentFont.
 * HasPropertyChanges then compares currentFont with initialFont and writes a differing font to the
 * selected objects through SaveToSelectedObjects. RenderPropertyValue loads both fonts from the
 * property value and pushes that value into the panel through Update. isUpdating is raised around
 * each of these updates.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class FontProperty : BaseProperty
    {
        /// <summary>
        /// initialFont is the font last rendered or saved and currentFont is the edited one; a save
        /// happens only when the two differ in family, size or style.
        /// </summary>
        protected Font initialFont;
        protected Font currentFont;
        public FontPanel fontPanel;
        protected TextHelper textHelper1;

        private System.ComponentModel.IContainer components = null;
        private DevComponents.DotNetBar.ButtonX btnFont;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem1;
        private DevComponents.DotNetBar.Controls.TextBoxX txtSize;
        private System.Windows.Forms.Panel panel1;

        public FontProperty()
        {
            InitializeComponent();
        }

        public FontProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();

            // The panel is built from the project settings and shown as the content of btnFont's
            // drop-down through controlContainerItem1.
            fontPanel = new FontPanel(designer.project.settings);
            controlContainerItem1.Control = fontPanel;

            textHelper1 = new TextHelper(txtSize, true);
            // The size box's TextHelper is given the range 0.001 to 100.
            textHelper1.MinValue = 0.001f;
            textHelper1.MaxValue = 100f;

            ApplyLabel(MyProperty.Name);
            fontPanel.FontPanelChanged += new FontPanel.FontChangedHandler(FontPanel_FontPanelChanged);

            txtSize.LostFocus += new System.EventHandler(this.TxtSize_LostFocus);
        }

        /// <summary>
        /// Keeps the current family and style, takes the typed size, saves if anything differs,
        /// then shows the new font in the panel; text that float.Parse cannot read raises an
        /// exception out of this handler.
        /// </summary>
        private void TxtSize_LostFocus(object sender, EventArgs e)
        {
            isUpdating = true;
            float size = float.Parse(txtSize.Text);
            currentFont = new Font(currentFont.FontFamily, size, currentFont.Style);
            HasPropertyChanges(false);
            fontPanel.SetFontToPanel(currentFont);
            isUpdating = false;
        }

        /// <summary>
        /// A font chosen in the panel is adopted and offered for saving at once.
        /// </summary>
        private void FontPanel_FontPanelChanged(Font fnt)
        {
            isUpdating = true;
            currentFont = fnt;
            HasPropertyChanges(false);
            isUpdating = false;
        }

        /// <summary>
        /// Only the panel is refreshed here; the size box is set by RenderPropertyValue and
        /// HasPropertyChanges.
        /// </summary>
        public override void Update(object obj)
        {
            Font fnt = (Font)obj;
            fontPanel.SetFontToPanel(fnt);
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);

            // Both fields start from the same value, so HasPropertyChanges finds no difference
            // until an edit.
            initialFont = (Font)MyProperty.Value;
            currentFont = (Font)MyProperty.Value;

            if (allSelectionsTheSame)
            {
                txtSize.Text = initialFont.Size.ToString();
            }
            else
            {
                isUpdating = true;
                isUpdating = false;
            }

            Update(MyProperty.Value);
        }

        /// <summary>
        /// Saves only when family, size or style differ. Copying
        /// currentFont to initialFont stops a repeat call from saving again. Always returns false.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            // Example: initial Arial 10 Regular and current Arial 12 Regular differ in size, so
            // the 12 pt font is saved, becomes initialFont and "12" is shown in the size box.
            if (!currentFont.FontFamily.Equals(initialFont.FontFamily) || !currentFont.Size.Equals(initialFont.Size) || currentFont.Style != initialFont.Style)
            {
                SaveToSelectedObjects(currentFont);
                ValueChanged = false;
                initialFont = currentFont;
                txtSize.Text = currentFont.Size.ToString();
            }

            // IsValid is set whether or not anything was saved.
            IsValid = true;

            return false;
        }

        private void cmbSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (isUpdating) { return; }

            try
            {
                // The style is fixed to Regular, so bold or italic from the current font is not
                // carried into the new one.
                FontStyle style = FontStyle.Regular;

                Font fnt = new Font(currentFont.FontFamily, float.Parse(txtSize.Text), style);
                currentFont = fnt;
                fontPanel.SetFontToPanel(fnt);                

                HasPropertyChanges(false);

            }
            catch (Exception)
            {
                // A size that cannot be parsed, or that the Font constructor rejects, puts "2"
                // back into the box.
                txtSize.Text = "2";
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btnFont = new DevComponents.DotNetBar.ButtonX();
            this.controlContainerItem1 = new DevComponents.DotNetBar.ControlContainerItem();
            this.txtSize = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnFont
            // 
            this.btnFont.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnFont.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFont.AutoExpandOnClick = true;
            this.btnFont.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnFont.Location = new System.Drawing.Point(0, 2);
            this.btnFont.Name = "btnFont";
            this.btnFont.Size = new System.Drawing.Size(99, 23);
            this.btnFont.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnFont.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem1});
            this.btnFont.TabIndex = 0;
            this.btnFont.Text = "Font";
            // 
            // controlContainerItem1
            // 
            this.controlContainerItem1.AllowItemResize = false;
            this.controlContainerItem1.GlobalItem = false;
            this.controlContainerItem1.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem1.Name = "controlContainerItem1";
            // 
            // txtSize
            // 
            this.txtSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSize.BackColor = System.Drawing.Color.White;
            this.txtSize.Border.Class = "TextBoxBorder";
            this.txtSize.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtSize.DisabledBackColor = System.Drawing.Color.White;
            this.txtSize.ForeColor = System.Drawing.Color.Black;
            this.txtSize.Location = new System.Drawing.Point(103, 2);
            this.txtSize.Name = "txtSize";
            this.txtSize.PreventEnterBeep = true;
            this.txtSize.Size = new System.Drawing.Size(63, 23);
            this.txtSize.TabIndex = 9;
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.txtSize);
            this.panel1.Controls.Add(this.btnFont);
            this.panel1.Location = new System.Drawing.Point(128, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(166, 28);
            this.panel1.TabIndex = 10;
            // 
            // FontProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(45)))));
            this.Controls.Add(this.panel1);
            this.Name = "FontProperty";
            this.Size = new System.Drawing.Size(297, 32);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
