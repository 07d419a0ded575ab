/*
 * Edits a numeric property in either a plain text box or an IntegerInput spinner, chosen by
 * DisplayType. Typed or spun values end up as text in txtValue. HasPropertyChanges parses that
 * text, compares it with initialValue and saves it as an int, float or double through
 * SaveToSelectedObjects. RenderPropertyValue loads the value, sets up the chosen control on the
 * first render where all selections match, and shows "[...]" when the selected objects disagree.
 * isUpdating keeps TextChanged from reacting to these programmatic writes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class NumericProperty : BaseProperty
    {
        public NumericProperty()
        {
            InitializeComponent();
        }
        public enum displayTypes
        {
            TextBox,
            NumericUpDown
        }

        /// <summary>
        /// Read during the one-time setup in RenderPropertyValue to decide which editor is visible,
        /// and again by SetValueUI and the timer check on every call.
        /// </summary>
        public displayTypes DisplayType { get; set; }
        public int DecimalPlaces { get; set; }
        /// <summary>
        /// MinValue, MaxValue and Increment are passed only to the spinner, during the one-time
        /// setup.
        /// </summary>
        public int MinValue { get; set; }
        public int MaxValue { get; set; }
        public int Increment { get; set; }


        /// <summary>
        /// Value last rendered or saved. It is NaN for mixed selections, and NaN compares unequal
        /// to every number, so any parsed entry then counts as a change.
        /// </summary>
        protected double initialValue = 0;
        protected bool isInteger = false;
        protected bool isFloat = false;
        protected bool isMultipleValues = false;
        protected bool entered = false;
        /// <summary>
        /// Set after a spinner change so that TextChanged reports a change even when the number
        /// equals initialValue; the next HasPropertyChanges clears it.
        /// </summary>
        protected bool forceUpdate = false;
        protected bool initialized = false;
        protected TextHelper textHelper1;
        /// <summary>
        /// Last good value, written back into the text box when its text cannot be parsed.
        /// </summary>
        private double lastValue;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox txtValue;
        private DevComponents.Editors.IntegerInput numericTextbox;

        public NumericProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();

            ApplyLabel(MyProperty.Name);

            // Non-integer values are rounded to this many places on render.
            DecimalPlaces = 2;

            Update(MyProperty.Value);

            txtValue.Left = 0;
            txtValue.Top = 1;

            numericTextbox.Left = 0;
            numericTextbox.Top = 0;

            // Only exact int and float types are detected; every other type goes through the
            // double branch of HasPropertyChanges.
            isInteger = (propDesc.PropertyType == typeof(int));
            isFloat = (propDesc.PropertyType == typeof(float));

            txtValue.Enabled = !MyProperty.ReadOnly;
            numericTextbox.Enabled = !MyProperty.ReadOnly;

            toolTip1.SetToolTip(txtValue, MyProperty.ToolTip);
            textHelper1 = new TextHelper(txtValue, true);
            txtValue.LostFocus += new System.EventHandler(this.txtValue_LostFocus);
            txtValue.TextChanged += new System.EventHandler(this.TxtValue_TextChanged);

            this.SizeChanged += NumericProperty_SizeChanged;
        }

        /// <summary>
        /// Stretches both editors to the panel width, with the spinner one pixel narrower.
        /// </summary>
        private void NumericProperty_SizeChanged(object sender, EventArgs e)
        {
            txtValue.Width = panel1.Width;
            numericTextbox.Width = panel1.Width - 1;
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);

            isUpdating = true;

            isMultipleValues = !allSelectionsTheSame;

            if (allSelectionsTheSame)
            {
                initialValue = Convert.ToDouble(value);
                if (!isInteger)
                {
                    // Example: 3.14159 with DecimalPlaces 2 becomes 3.14.
                    initialValue = Math.Round(initialValue, DecimalPlaces);
                }
                lastValue = initialValue;

                SetValueUI(initialValue.ToString());

                // This setup runs once, on the first render where all selections match, so the
                // display settings must be assigned before that render.
                if (!initialized)
                {
                    if (DisplayType == NumericProperty.displayTypes.TextBox)
                    {
                        designer.project.settings.ThemeControl(txtValue);
                    }
                    else
                    {
                        numericTextbox.BackgroundStyle.BackColor = Color.White;
                        numericTextbox.BackgroundStyle.BackColor2 = Color.White;
                        numericTextbox.Increment = this.Increment;
                        numericTextbox.MinValue = this.MinValue;

                        // A MaxValue of zero or less leaves the spinner's own maximum and shows no
                        // range tooltip.
                        if (MaxValue > 0)
                        {
                            numericTextbox.MaxValue = MaxValue;
                            toolTip1.SetToolTip(numericTextbox, string.Format("{0} from {1} to {2}", MyProperty.Name, MinValue.ToString(), MaxValue.ToString()));
                        }
                    }

                    numericTextbox.Visible = (DisplayType == NumericProperty.displayTypes.NumericUpDown);
                    txtValue.Visible = (DisplayType == NumericProperty.displayTypes.TextBox);

                    initialized = true;
                }

            }
            else
            {
                // With mixed selections the placeholder is shown and nothing is set up.
                initialValue = double.NaN;
                SetValueUI("[...]");
            }

            isUpdating = false;
        }

        /// <summary>
        /// Writes the text to txtValue, and also to the spinner when it is the active display.
        /// isUpdating is false when this returns, even if the caller had set it.
        /// </summary>
        private void SetValueUI(string value)
        {
            isUpdating = true;
            txtValue.Text = value;
            if (DisplayType == NumericProperty.displayTypes.NumericUpDown)
            {
                numericTextbox.Text = value;
            }

            isUpdating = false;
        }

        private void txtValue_LostFocus(object sender, EventArgs e)
        {
            HasPropertyChanges(false);
            entered = false;
        }

        /// <summary>
        /// Only marks state; the save waits for lost focus, Enter, Leave or the timer.
        /// </summary>
        private void TxtValue_TextChanged(object sender, EventArgs e)
        {
            if (isUpdating) return;

            // An empty entry, a lone "-" or a lone "." counts as valid so the user can keep typing
            // a number.
            if (string.IsNullOrEmpty(txtValue.Text) || txtValue.Text == "-" || txtValue.Text == ".")
            {
                IsValid = true;
                return;
            }

            double v = 0;

            if (double.TryParse(txtValue.Text, out v))
            {
                // If the number equals initialValue and forceUpdate is not set, ValueChanged and
                // IsValid are left as they were.
                if (v != initialValue || forceUpdate)
                {
                    ValueChanged = true;
                    IsValid = true;
                }
            }
            else
            {
                IsValid = false;
            }
        }

        /// <summary>
        /// Example for an int property, initial 3 and text "5": int.TryParse saves 5 and sets
        /// initialValue to 5. Because isFloat is false, the double branch also runs, but it parses
        /// 5, which now equals initialValue, so nothing is saved twice.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            double newVal = 0;
            int newI = 0;

            float newF = 0;

            if (isInteger)
            {
                if (int.TryParse(txtValue.Text, out newI))
                {
                    if (newI != initialValue)
                    {
                        SaveToSelectedObjects(newI);
                        initialValue = newI;
                        lastValue = newI;
                        ValueChanged = false;
                    }
                }
            }

            if (isFloat && float.TryParse(txtValue.Text, out newF))
            {
                if (newF != initialValue)
                {
                    SaveToSelectedObjects(newF);
                    initialValue = newF;
                    lastValue = newF;
                    ValueChanged = false;
                }
            }
            else
            {
                if (double.TryParse(txtValue.Text, out newVal))
                {
                    if (newVal != initialValue)
                    {
                        SaveToSelectedObjects(newVal);
                        initialValue = newVal;
                        lastValue = newVal;
                        ValueChanged = false;
                    }
                }
                else
                {
                    // Unparseable text is replaced with lastValue, except with mixed selections,
                    // where "[...]" is left in place.
                    if (!isMultipleValues)
                    {
                        txtValue.Text = lastValue.ToString();
                    }
                }
            }

            forceUpdate = false;
            IsValid = true;

            // Always returns false, whether or not a value was saved.
            return false;
        }

        /// <summary>
        /// Only the spinner display is polled; the text box relies on focus loss and Enter.
        /// </summary>
        public override void CheckForUpdatesFromTimer()
        {
            if (DisplayType == NumericProperty.displayTypes.NumericUpDown)
            {
                HasPropertyChanges(false);
            }
        }

        private void numericTextbox_ValueChanged_1(object sender, EventArgs e)
        {
            if (isUpdating) { return; }
            // The spinner's value is copied into txtValue, which HasPropertyChanges reads; the
            // save itself happens on Leave, Enter or the timer.
            SetValueUI(numericTextbox.Value.ToString());
            forceUpdate = true;
        }

        private void numericTextbox_Leave_1(object sender, EventArgs e)
        {
            HasPropertyChanges(false);
        }

        private void numericTextbox_MouseUp(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Enter commits the spinner's value.
        /// </summary>
        private void numericTextbox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Return)
            {
                HasPropertyChanges(false);
            }
        }

        /// <summary>
        /// Enter commits the typed text without waiting for focus loss.
        /// </summary>
        private void txtValue_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Return)
            {
                HasPropertyChanges(false);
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
        /// Both editors sit inside panel1, and only one of them is made visible on the first
        /// matching render.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.panel1 = new System.Windows.Forms.Panel();
            this.numericTextbox = new DevComponents.Editors.IntegerInput();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericTextbox)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.numericTextbox);
            this.panel1.Controls.Add(this.txtValue);
            this.panel1.Location = new System.Drawing.Point(128, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(183, 28);
            this.panel1.TabIndex = 9;
            // 
            // numericTextbox
            // 
            this.numericTextbox.BackgroundStyle.Class = "DateTimeInputBackground";
            this.numericTextbox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.numericTextbox.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2;
            this.numericTextbox.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Left;
            this.numericTextbox.Location = new System.Drawing.Point(52, 4);
            this.numericTextbox.Name = "numericTextbox";
            this.numericTextbox.ShowUpDown = true;
            this.numericTextbox.Size = new System.Drawing.Size(80, 23);
            this.numericTextbox.TabIndex = 10;
            this.numericTextbox.Value = 1;
            this.numericTextbox.ValueChanged += new System.EventHandler(this.numericTextbox_ValueChanged_1);
            this.numericTextbox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numericTextbox_KeyDown);
            this.numericTextbox.Leave += new System.EventHandler(this.numericTextbox_Leave_1);
            this.numericTextbox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.numericTextbox_MouseUp);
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
            this.txtValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtValue_KeyDown);
            // 
            // NumericProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.panel1);
            this.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
            this.Name = "NumericProperty";
            this.Size = new System.Drawing.Size(314, 30);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericTextbox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
