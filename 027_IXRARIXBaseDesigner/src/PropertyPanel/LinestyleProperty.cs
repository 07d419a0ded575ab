/*
 * Edits a LineStyle value through two combo boxes: one picks a style from LineStyle.openGLStyles,
 * the other a weight from the list 1 to 5 or typed in. RenderPropertyValue fills the style list
 * and selects the current values. When the selected objects differ, it selects a "[...]"
 * placeholder instead. Style or weight selection changes and the weight box losing focus all call
 * HasPropertyChanges. That method parses both boxes, builds a new LineStyle and saves it only when
 * it differs from initialValue, which it then takes as the new baseline. isUpdating stops
 * selections made while rendering from being saved.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

using IXRARIX.BaseDesigner.Drawing;
using System.Drawing;
using Point = System.Drawing.Point;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class LinestyleProperty : BaseProperty
    {
        /// <summary>
        /// Holds the positions 0 to n-1 of the style items, filled in the same order as the items.
        /// </summary>
        protected List<int> valueList;
        protected bool isMultipleValues;
        /// <summary>
        /// The last rendered or saved value, used as the baseline for change detection and as the
        /// fallback for input that cannot be parsed.
        /// </summary>
        protected LineStyle initialValue;
        /// <summary>
        /// The style's enum value as an integer, used directly as the combo selection index.
        /// </summary>
        int initialindex;

        private System.ComponentModel.IContainer components;
        private Panel panel1;
        private ComboBoxEx cmbStyle;
        private ComboBoxEx cmbWeight;
        private ToolTip toolTip1;

        public LinestyleProperty()
            : base()
        {
            InitializeComponent();
        }

        public LinestyleProperty(BaseDesigner designer, System.ComponentModel.PropertyDescriptor propDesc, object obj)
            : base(designer, propDesc, obj)
        {
           
            InitializeComponent();
            panel1.BackColor = designer.project.settings.PanelBackground;
            if (PropertyType == BaseProperty.PropertyTypes.Command)
            {
                panel1.BackColor = designer.project.settings.AccentColor;
            }
            else
            {
                panel1.BackColor = designer.project.settings.PanelBackground;
            }

 
            designer.project.settings.ThemeControl(cmbStyle);
            designer.project.settings.ThemeControl(cmbWeight);

            // Update runs before the weight items are added and before any change handler is
            // attached, so rendering here cannot trigger a save. With the weight list still empty,
            // RenderPropertyValue's index selection throws and its catch shows the thickness as
            // text.
            ApplyLabel(MyProperty.Name);
            

            Update(MyProperty.Value);

            cmbStyle.Enabled = !MyProperty.ReadOnly;
            cmbWeight.Enabled = !MyProperty.ReadOnly;
            
            cmbWeight.Top = 0;
            cmbStyle.Top = 0;
            cmbStyle.Left = 0;

            toolTip1.SetToolTip(cmbStyle, "Select line style");
            toolTip1.SetToolTip(cmbWeight, "Select line weight");

            cmbWeight.Items.Add("1");
            cmbWeight.Items.Add("2");
            cmbWeight.Items.Add("3");
            cmbWeight.Items.Add("4");
            cmbWeight.Items.Add("5");
           

            this.SizeChanged += LinestyleProperty_SizeChanged;
            // The style box, the weight box and the weight box's focus loss all share one handler
            // that checks for changes.
            cmbStyle.SelectedIndexChanged += CmbWeight_LostFocus;
            cmbWeight.SelectedIndexChanged += CmbWeight_LostFocus;
            cmbWeight.LostFocus += CmbWeight_LostFocus;
        }



        private void CmbWeight_LostFocus(object sender, EventArgs e)
        {
            // Passes false because this call comes from user input, not from the property timer.
            HasPropertyChanges(false);
        }

        private void LinestyleProperty_SizeChanged(object sender, EventArgs e)
        {
            int extra_space = 5;
            dpiScale = 1f;

            // The style box takes the panel width minus the weight box, a 5-pixel gap and a
            // 4-pixel margin. With dpiScale set to 1 the division has no effect. Example: panel
            // 140, weight 49 gives style 82 and weight Left 87.
            cmbStyle.Width = (int)(panel1.Width/dpiScale - (cmbWeight.Width + extra_space + 4));
            cmbWeight.Left = cmbStyle.Width + extra_space;
           

        }

        
        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);

            // Set while selections are changed in code, so HasPropertyChanges returns early
            // instead of saving.
            isUpdating = true;
            this.isMultipleValues = !allSelectionsTheSame;
            string multipleValues = "[...]";
            int index = 0;
         
            valueList = new List<int>();


            // The style list is rebuilt on every render in Enum.GetValues order.
            cmbStyle.Items.Clear();

            foreach (object val in Enum.GetValues(typeof(LineStyle.openGLStyles)))
            {
                cmbStyle.Items.Add(val);
                this.valueList.Add(index);
                index++;
            }

            try
            {
                if (allSelectionsTheSame)
                {
                    initialValue = (LineStyle)value;

                    // A thickness of 0 is shown and compared as 1.
                    if (initialValue.Thickness == 0)
                    {
                        initialValue.Thickness = 1;

                      

                    }
                    try
                    {
                        
                        // A thickness from 1 to 5 selects index thickness minus 1 (for example 3
                        // gives index 2). Any other value throws, and the catch puts the number
                        // into the editable text instead.
                        cmbWeight.SelectedIndex = initialValue.Thickness - 1;
                       

                    }
                    catch (Exception)
                    {
                        cmbWeight.Text = initialValue.Thickness.ToString();
                    }



                    // This index matches the list position only when the enum values run 0, 1, 2
                    // in order.
                    initialindex = (int)initialValue.Style;

                    if (cmbStyle.Items[0].ToString() == multipleValues)
                    {
                        cmbStyle.Items.RemoveAt(0); //remove multiple values 
                    }

                    cmbStyle.SelectedIndex = initialindex; // display selected Property

                }
                else
                {
                    // With differing selections the weight box is left as it was, and only the
                    // style shows the placeholder.
                    if (cmbStyle.Items[0].ToString() != multipleValues)
                    {
                        cmbStyle.Items.Insert(0, multipleValues);
                    }
                    cmbStyle.SelectedIndex = 0; //Display Multiple Values
                }
            }
            catch (Exception exc)
            {
                // A failed cast or selection is reported to the user, and isUpdating is still
                // reset below.
                this.designer.UI.HandleError("Cannot set property", exc, "");
            }
            isUpdating = false;
        }

        private void txtValue_LostFocus(object sender, EventArgs e)
        {
            HasPropertyChanges(false);
        }

        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            if (isUpdating)
            {
                return false;
            }
            

            int weight = 1;
            // Text that is not a number keeps the baseline thickness.
            if(!int.TryParse(cmbWeight.Text, out weight))
            {
              weight = initialValue.Thickness;

            }

            // Typed weights above 10 are capped, so "25" saves as 10.
            if(weight > 10)
            {
                 
                weight = 10;
            }

            int index = this.initialindex;

            try
            {
                 // "[...]", or any text that is not an enum name, fails to parse. With differing
                 // selections nothing is saved; otherwise the current style is kept.
                 index = (int) Enum.Parse(typeof(LineStyle.openGLStyles), cmbStyle.Text);
            } catch (Exception)
            {
                if (this.isMultipleValues)
                {
                    return false;
                }
                index = (int) this.initialValue.Style;
            }


            // A value is written only when style or thickness differs from the baseline. The saved
            // value then becomes the baseline, so repeated calls do not save again. The method
            // returns false on every path.
            LineStyle t = new LineStyle(weight, (LineStyle.openGLStyles)index);
           
            if (t.Style != initialValue.Style || t.Thickness != initialValue.Thickness)
            {
                SaveToSelectedObjects(t);
                initialValue = t;
                ValueChanged = false;
            }
            
            return false;
            
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                // components owns toolTip1, so disposing it also disposes the tooltip.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// cmbStyle is a DropDownList, so its Text is always an enum name or "[...]". cmbWeight
        /// accepts typed text, which is why HasPropertyChanges parses Text rather than the selected
        /// index.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panel1 = new Panel();
            this.cmbWeight = new ComboBoxEx();
            this.cmbStyle = new ComboBoxEx();
            this.toolTip1 = new ToolTip(this.components);
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.panel1.BackColor = Color.Transparent;
            this.panel1.Controls.Add(this.cmbWeight);
            this.panel1.Controls.Add(this.cmbStyle);
            this.panel1.Location = new Point(128, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(140, 28);
            this.panel1.TabIndex = 10;
            // 
            // cmbWeight
            // 
            this.cmbWeight.DisplayMember = "Text";
            this.cmbWeight.DrawMode = DrawMode.OwnerDrawFixed;
            this.cmbWeight.ForeColor = Color.Black;
            this.cmbWeight.FormattingEnabled = true;
            this.cmbWeight.ItemHeight = 18;
            this.cmbWeight.Location = new Point(59, 3);
            this.cmbWeight.Name = "cmbWeight";
            this.cmbWeight.Size = new Size(49, 24);
            this.cmbWeight.Style = eDotNetBarStyle.StyleManagerControlled;
            this.cmbWeight.TabIndex = 1;
            // 
            // cmbStyle
            // 
            this.cmbStyle.DisplayMember = "Text";
            this.cmbStyle.DrawMode = DrawMode.OwnerDrawFixed;
            this.cmbStyle.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbStyle.ForeColor = Color.Black;
            this.cmbStyle.FormattingEnabled = true;
            this.cmbStyle.ItemHeight = 18;
            this.cmbStyle.Location = new Point(3, 3);
            this.cmbStyle.Name = "cmbStyle";
            this.cmbStyle.Size = new Size(42, 24);
            this.cmbStyle.Style = eDotNetBarStyle.StyleManagerControlled;
            this.cmbStyle.TabIndex = 0;
            // 
            // LinestyleProperty
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.Controls.Add(this.panel1);
            this.Name = "LinestyleProperty";
            this.Size = new Size(268, 32);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

    }
}
