/*
 * Edits a colour property with a colour picker button whose text names the colour or shows its RGB
 * values. A user pick sets ValueChanged and runs HasPropertyChanges, which writes the colour to
 * every selected object when it differs from the baseline or the selection is mixed, then resets
 * the baseline and text. RenderPropertyValue loads the stored value as the baseline and clears
 * ValueChanged after updating the picker, so the picker event raised by that refresh saves
 * nothing.
 */
using DevComponents.DotNetBar.Controls;
using IXRARIX.BaseDesigner;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class ColorProperty : BaseProperty
    {
        /// <summary>
        /// Baseline colour, set from MyProperty.Value on render and moved to the saved colour after
        /// each write.
        /// </summary>
        protected Color initialValue;

        public ColorProperty()
        {
            InitializeComponent();
        }

        public ColorProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            this.colorPickerButton1.BackColor = designer.project.settings.PanelBackground;
            this.colorPickerButton1.ForeColor = designer.project.settings.FontColor;
            ApplyLabel(MyProperty.Name);
            this.colorPickerButton1.Enabled = !MyProperty.ReadOnly;
            // Command rows put the accent colour behind the picker to match the row background.
            if (this.PropertyType == PropertyTypes.Command)
            {
                this.colorPickerButton1.BackColor = designer.project.settings.AccentColor;
            }
            colorPickerButton1.SelectedColorChanged += ColorPickerButton1_SelectedColorChanged;
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);
            // Reads the stored property value rather than the value argument; with a mixed
            // selection the picker keeps whatever colour it already had.
            initialValue = (Color)this.MyProperty.Value;
            if (allSelectionsTheSame)
            {
                this.colorPickerButton1.SelectedColor = initialValue;
            }
            this.ValueChanged = false;
            SetColorText();
        }

        /// <summary>
        /// Text is chosen in order: "[...]" for a mixed selection, the colour's own name, its
        /// known-colour name, "empty", a matching known colour found by GetColorName, else "R, G,
        /// B"; the tooltip shows the RGB values in every case.
        /// </summary>
        public void SetColorText()
        {
            string clrTxt = "";
            Color c = this.colorPickerButton1.SelectedColor;
            if (!AllValuesTheSame)
            {
                clrTxt = "[...]";
            }
            else if (c.IsNamedColor)
            {
                clrTxt = c.Name;
            }
            else if (c.IsKnownColor)
            {
                clrTxt = c.ToKnownColor().ToString();
            }
            else if (c.IsEmpty)
            {
                clrTxt = "empty";
            }
            else
            {
                string cName = GetColorName(c);
                if (cName != null)
                {
                    clrTxt = cName;
                }
                else
                {
                    clrTxt = string.Format("{0}, {1}, {2}", c.R, c.G, c.B);
                }
            }
            this.colorPickerButton1.Text = clrTxt;
            this.colorPickerButton1.Tooltip = String.Format("RGB: {0}, {1}, {2}", c.R, c.G, c.B);
        }

        /// <summary>
        /// Looks up a non-system known colour with the same ARGB value, so an unnamed opaque 255,
        /// 0, 0 gives "Red"; returns null when none matches.
        /// </summary>
        private string GetColorName(Color c)
        {
            string name = null;
            System.Array colors = System.Enum.GetValues(typeof(KnownColor));
            foreach (KnownColor know in colors)
            {
                Color aboutToCheck = Color.FromKnownColor(know);
                if (c.ToArgb() == aboutToCheck.ToArgb() && !aboutToCheck.IsSystemColor)
                {
                    name = aboutToCheck.Name;
                    break;
                }
            }
            if (c == Color.Black)
            {
                name = "Black";
            }
            return name;
        }

        /// <summary>
        /// Marks the change as user-made, which HasPropertyChanges requires before it saves.
        /// </summary>
        private void ColorPickerButton1_SelectedColorChanged(object sender, EventArgs e)
        {
            this.ValueChanged = true;
            HasPropertyChanges(false);
        }

        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            Color val = this.colorPickerButton1.SelectedColor;
            // A save needs a user change flag and either a colour that differs from the baseline or
            // a mixed selection.
            if ((val != initialValue || !AllValuesTheSame) && ValueChanged)
            {
                SaveToSelectedObjects(val);                   
                // The baseline and flag are reset so the same colour is not written again until
                // the user picks anew.
                initialValue = val;
                ValueChanged = false;
                SetColorText();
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
        private DevComponents.DotNetBar.ColorPickerButton colorPickerButton1;
        #endregion

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ColorProperty));
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.colorPickerButton1 = new DevComponents.DotNetBar.ColorPickerButton();
            this.SuspendLayout();
            // 
            // colorPickerButton1
            // 
            this.colorPickerButton1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.colorPickerButton1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.colorPickerButton1.AutoExpandOnClick = true;
            this.colorPickerButton1.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.colorPickerButton1.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.colorPickerButton1.Image = ((System.Drawing.Image)(resources.GetObject("colorPickerButton1.Image")));
            this.colorPickerButton1.Location = new System.Drawing.Point(128, 3);
            this.colorPickerButton1.Name = "colorPickerButton1";
            this.colorPickerButton1.SelectedColorImageRectangle = new System.Drawing.Rectangle(2, 2, 12, 12);
            this.colorPickerButton1.Size = new System.Drawing.Size(127, 23);
            this.colorPickerButton1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro;
            this.colorPickerButton1.TabIndex = 11;
            this.colorPickerButton1.Text = "Color";
            this.colorPickerButton1.TextAlignment = DevComponents.DotNetBar.eButtonTextAlignment.Left;
            // 
            // ColorProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.colorPickerButton1);
            this.Name = "ColorProperty";
            this.Size = new System.Drawing.Size(258, 32);
            this.Controls.SetChildIndex(this.colorPickerButton1, 0);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
