/*
 * Edits a string property in a text box that grows from one line into a scrolling multiline box
 * with an editor button as the text gets longer. A timer every 800 ms compares the text length
 * with the last one seen and calls SetAutoSize, which picks a size type by length. SetView then
 * lays out panel1 and the control's own height for that size. Text edits set ValueChanged.
 * HasPropertyChanges saves on Enter or focus loss when the text differs from initialValue and is
 * not the "[...]" placeholder shown for mixed selections. btnEditor opens a TextEditor dialog for
 * editing the text.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Properties;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class StringProperty : BaseProperty
    {
        /// <summary>
        /// The thresholds for these sizes are chosen by length in SetAutoSize.
        /// </summary>
        public enum sizeTypes
        {
            singleLine = 0,
            multiline = 1,
            hugetext = 2
        }

        private bool _MultiLine = false;

        /// <summary>
        /// Only shows or hides the expander image.
        /// </summary>
        public bool MultiLine
        {
            get
            { return _MultiLine; }
            set
            {
                _MultiLine = value;
                expPicuctureBox.Visible = value;
            }
        }

        private bool _Expanded = false;

        /// <summary>
        /// Only swaps the expander icon between collapse and expand.
        /// </summary>
        public bool Expanded
        {
            get 
            { 
                return _Expanded;
            }
            set
            {
                _Expanded = value;
                expPicuctureBox.Image = value == true ? Resources.collapse16 : Resources.expand16;
            }
        }
        
        protected sizeTypes sizeType;
        /// <summary>
        /// Text length at the last timer check; the layout is redone only when the length changes.
        /// </summary>
        private int lastLength = 0;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.PictureBox expPicuctureBox;
        private System.Windows.Forms.PictureBox btnEditor;
        private System.Windows.Forms.Timer tmrResize;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox txtValue;

        public StringProperty()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Text last loaded or saved. It is empty for mixed selections, so the placeholder never
        /// counts as the baseline.
        /// </summary>
        string initialValue = "";

        public StringProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            designer.project.settings.ThemeControl(txtValue);

            expPicuctureBox.Visible = false;

            ApplyLabel(MyProperty.Name);

            toolTip1.SetToolTip(txtValue, MyProperty.ToolTip);
            txtValue.Enabled = !MyProperty.ReadOnly;
            txtValue.ShortcutsEnabled = true;
            txtValue.LostFocus += new System.EventHandler(this.txtValue_LostFocus);
            txtValue.TextChanged += new System.EventHandler(this.TxtValue_TextChanged);
            txtValue.KeyDown += TxtValue_KeyDown;

            // Starts the length check that drives the automatic resizing.
            tmrResize.Enabled = true;
        }

        private void TxtValue_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Return)
            {
                HasPropertyChanges(false);
            }
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);
            initialValue = (string)MyProperty.Value;

            if (allSelectionsTheSame)
            {
                // When all selections match, the shown text is the defaultValue of the first entry
                // in PropertyObjects.
                initialValue = (string)MyProperty.PropertyObjects[0].defaultValue;
                txtValue.Text = initialValue;
            }
            else
            {
                initialValue = "";
                // HasPropertyChanges refuses to save this placeholder text.
                txtValue.Text = "[...]";
            }

            SetAutoSize();
        }

        /// <summary>
        /// Example: 29 characters stay single line, 30 become multiline (panel 100 px high), and
        /// 131 become hugetext (panel 250 px high).
        /// </summary>
        public void SetAutoSize()
        {
            var size = sizeTypes.singleLine;
            if (txtValue.Text.Length > 29)
            {
                size = sizeTypes.multiline;
                if (txtValue.Text.Length > 130)
                {
                    size = sizeTypes.hugetext;
                }
            }
            SetView(size);
        }

        /// <summary>
        /// Multiline sizes put the panel below the label at full width less 10 and make the text
        /// box fill it. The single line size puts the panel right of the label at maxLabelLength
        /// times dpiScale and 32 scaled pixels high; at dpiScale 1.5 that is 48 px.
        /// </summary>
        private void SetView(sizeTypes size)
        {
            btnEditor.Visible = false;
            int leftOffset = 3;
            if (size == sizeTypes.multiline || size == sizeTypes.hugetext)
            {
                txtValue.ScrollBars = ScrollBars.Both;
                panel1.Top = lblLabel.Height + lblLabel.Top + 2;
                panel1.Left = 5;
                panel1.Width = this.Width - 10;

                panel1.Height = 100;
                if (size == sizeTypes.hugetext)
                {
                    panel1.Height = 250;
                }

                btnEditor.Visible = true;
                
                txtValue.Multiline = true;
                txtValue.Dock = DockStyle.Fill;
                txtValue.Top = 3;
                // The control grows to the panel's bottom edge, so the row takes the height of the
                // larger box.
                this.Height = panel1.Height + panel1.Top;
            }
            else
            {
                txtValue.ScrollBars = ScrollBars.None;
                txtValue.Multiline = false;
                panel1.Top = 1;
                panel1.Left = (int)(maxLabelLength * dpiScale);
                panel1.Height = (int)(32 * dpiScale);
                panel1.Width = this.Width - (panel1.Left + leftOffset);
                txtValue.Dock = DockStyle.None;
                this.Height = (int)(32 * dpiScale);
            }

            sizeType = size;
            // Applies the width rules for the new size type at once, without waiting for a Resize
            // event.
            StringProperty_Resize(null, null);
        }

        /// <summary>
        /// Sets widths by size type: the single line panel fills from its left edge to the
        /// control's right edge less 3 px, and multiline panels take the full width less 10.
        /// </summary>
        private void StringProperty_Resize(object sender, EventArgs e)
        {
            int leftOffset = 3;
            txtValue.Left = 0;
            txtValue.Width = panel1.Width;
            if (sizeType == sizeTypes.singleLine)
            {
                panel1.Width = this.Width - (panel1.Left + leftOffset);
            }
            else
            {
                panel1.Width = this.Width - 10;
            }

            
        }

        private void txtValue_LostFocus(object sender, System.EventArgs e)
        {
            HasPropertyChanges(false);
        }

        private void TxtValue_TextChanged(object sender, System.EventArgs e)
        {
            // Programmatic text changes also set this, but HasPropertyChanges still requires the
            // text to differ from initialValue before it saves.
            ValueChanged = true;
        }

        /// <summary>
        /// Example: initialValue "abc" and typed text "abcd" is saved, becomes the new initialValue
        /// and returns true; repeating the call then returns false.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            if (txtValue.Text != initialValue && txtValue.Text != "[...]" && ValueChanged)
            {
                SaveToSelectedObjects(txtValue.Text);
                initialValue = txtValue.Text;
                ValueChanged = false;
                return true;
            }
            return false;
        }

        private void btnEditor_Click(object sender, EventArgs e)
        {
            TextEditor ed = new TextEditor();
            ed.StartPosition = FormStartPosition.CenterParent;
            ed.Value = txtValue.Text;
            // The dialog is owned by the designer, and its text is taken only on OK; the
            // TextChanged that follows marks it for the next commit.
            if (ed.ShowDialog(designer) == DialogResult.OK)
            {
                txtValue.Text = ed.Value;
            }
            ed.Dispose();
        }

        /// <summary>
        /// Runs every 800 ms and redoes the layout only when the length has changed since the last
        /// tick.
        /// </summary>
        private void tmrResize_Tick(object sender, EventArgs e)
        {
            if (txtValue.Text.Length != lastLength)
            {
                SetAutoSize();
                lastLength = txtValue.Text.Length;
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

        /// <summary>
        /// Layout: panel1 holds the text box, btnEditor is hidden until a multiline size is chosen,
        /// and tmrResize ticks every 800 ms.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StringProperty));
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.expPicuctureBox = new System.Windows.Forms.PictureBox();
            this.btnEditor = new System.Windows.Forms.PictureBox();
            this.tmrResize = new System.Windows.Forms.Timer(this.components);
            this.panel1 = new System.Windows.Forms.Panel();
            this.txtValue = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.expPicuctureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnEditor)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // expPicuctureBox
            // 
            this.expPicuctureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.expPicuctureBox.Image = ((System.Drawing.Image)(resources.GetObject("expPicuctureBox.Image")));
            this.expPicuctureBox.Location = new System.Drawing.Point(108, 7);
            this.expPicuctureBox.Name = "expPicuctureBox";
            this.expPicuctureBox.Size = new System.Drawing.Size(19, 21);
            this.expPicuctureBox.TabIndex = 6;
            this.expPicuctureBox.TabStop = false;
            // 
            // btnEditor
            // 
            this.btnEditor.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEditor.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnEditor.Image = ((System.Drawing.Image)(resources.GetObject("btnEditor.Image")));
            this.btnEditor.Location = new System.Drawing.Point(279, 4);
            this.btnEditor.Name = "btnEditor";
            this.btnEditor.Size = new System.Drawing.Size(19, 21);
            this.btnEditor.TabIndex = 7;
            this.btnEditor.TabStop = false;
            this.btnEditor.Visible = false;
            this.btnEditor.Click += new System.EventHandler(this.btnEditor_Click);
            // 
            // tmrResize
            // 
            this.tmrResize.Interval = 800;
            this.tmrResize.Tick += new System.EventHandler(this.tmrResize_Tick);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.txtValue);
            this.panel1.Location = new System.Drawing.Point(128, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(170, 29);
            this.panel1.TabIndex = 10;
            // 
            // txtValue
            // 
            this.txtValue.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtValue.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtValue.ForeColor = System.Drawing.Color.White;
            this.txtValue.Location = new System.Drawing.Point(3, 3);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(43, 23);
            this.txtValue.TabIndex = 8;
            // 
            // StringProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.btnEditor);
            this.Controls.Add(this.expPicuctureBox);
            this.Controls.Add(this.panel1);
            this.Name = "StringProperty";
            this.Size = new System.Drawing.Size(301, 29);
            this.Resize += new System.EventHandler(this.StringProperty_Resize);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.Controls.SetChildIndex(this.expPicuctureBox, 0);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.btnEditor, 0);
            ((System.ComponentModel.ISupportInitialize)(this.expPicuctureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnEditor)).EndInit();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
