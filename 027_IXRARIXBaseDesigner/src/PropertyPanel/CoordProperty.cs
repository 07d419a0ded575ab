/*
 * Edits a three-part coordinate property in a property panel through three text boxes, with the
 * third box hidden in the 2D style. RenderPropertyValue rounds the current value and fills each
 * box, showing "[...]" when the selected objects disagree on that component, and stores the shown
 * text in each box's Tag. Leaving a box, or a call from the property timer, runs
 * HasPropertyChanges. It compares each box with its Tag and, on any parsed difference, calls
 * SaveToSelectedObjects to write the edited components to every selected object between undo and
 * redo snapshots.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public partial class CoordProperty : BaseProperty
    {
        public enum CoordStyles { threeD = 0, twoD = 1 }
        /// <summary>
        /// Read at each RenderPropertyValue call, so a caller sets it before rendering; twoD hides
        /// the third box and shrinks the control.
        /// </summary>
        public CoordStyles CoordStyle = CoordStyles.threeD;

        Vector3 initialValue;
        protected TextHelper textHelper1;
        protected TextHelper textHelper2;
        protected TextHelper textHelper3;

        public CoordProperty()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Number of digits kept when rounding shown values; the default 0 rounds to whole numbers,
        /// and Math.Round's default round-to-even rule turns 2.5 into 2.
        /// </summary>
        public int DecimalPlaces { get; set; }

        public CoordProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj) : base(designer, propDesc, obj)
        {
            InitializeComponent();

            designer.project.settings.ThemeControl(this.txtX.textBox);
            designer.project.settings.ThemeControl(this.txtY.textBox);
            designer.project.settings.ThemeControl(this.txtZ.textBox);
            this.txtX.BackColor = designer.project.settings.PanelBackground;
            this.txtY.BackColor = designer.project.settings.PanelBackground;
            this.txtZ.BackColor = designer.project.settings.PanelBackground;
            ApplyLabel(MyProperty.Name);


            // The boxes copy the control's Enabled state once, at construction.
            txtX.Enabled = Enabled;
            txtY.Enabled = Enabled;
            txtZ.Enabled = Enabled;

            textHelper1 = new TextHelper(txtX.textBox, true);
            textHelper2 = new TextHelper(txtY.textBox, true);
            textHelper3 = new TextHelper(txtZ.textBox, true);

            // Losing focus commits the box with fromPropertyTimer false, which also restores
            // unparsable text.
            txtX.textBox.LostFocus += txtBox_LostFocus; 
            txtY.textBox.LostFocus += txtBox_LostFocus; 
            txtZ.textBox.LostFocus += txtBox_LostFocus;
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);

            // initialValue holds the rounded value and supplies every component that
            // HasPropertyChanges finds unchanged.
            initialValue = (Vector3)MyProperty.Value;
            initialValue.X = Math.Round(initialValue.X, DecimalPlaces);
            initialValue.Y = Math.Round(initialValue.Y, DecimalPlaces);
            initialValue.Z = Math.Round(initialValue.Z, DecimalPlaces);

            SetTextFields(txtX.textBox, initialValue.X, 0);
            SetTextFields(txtY.textBox, initialValue.Y, 1);
            SetTextFields(txtZ.textBox, initialValue.Z, 2);

            // Heights are 96-dpi pixels scaled by dpiScale: 32 for one row, 61 when the Height row
            // is shown.
            if (CoordStyle == CoordStyles.twoD)
            {
                Height = (int)(32 * dpiScale);
                txtZ.Visible = false;
            }
            else
            {
                txtZ.Visible = true;
                txtZ.Left = panel1.Left;
                Height = (int)(61 * dpiScale);
            }
        }

        /// <summary>
        /// Shows the one component shared by all selected objects, or "[...]" if any two differ
        /// after rounding; Tag keeps the shown text as the baseline for change detection.
        /// </summary>
        public void SetTextFields(TextBox ctl, double val, int position)
        {
            int count = 0;

            double lastValue = 0;
            bool allSame = true;

            foreach (PropertyObject p in MyProperty.PropertyObjects)
            {
                Vector3 v1 = (Vector3)p.defaultValue;
                // A position of 1 picks Y, 2 picks Z, and any other value picks X.
                double dd = v1.X;
                if (position == 1)
                {
                    dd = v1.Y;
                }
                else if (position == 2)
                {
                    dd = v1.Z;
                }

                dd = Math.Round(dd, DecimalPlaces);

                // The count check lets the first object's value through even when it differs from
                // the starting 0; with DecimalPlaces 2, X values 1.234 and 1.2349 both round to
                // 1.23 and show "1.23".
                if (dd != lastValue && count > 0)
                {
                    allSame = false;
                    break;
                }
                
                lastValue = dd;
                count++;

            }

            // With no property objects the loop never runs and the box shows "0".
            if (allSame)
            {
                ctl.Text = lastValue.ToString();
            }
            else
            {
                ctl.Text = "[...]";
            }

            ctl.Tag = ctl.Text;
        }

        private void txtBox_LostFocus(object sender, EventArgs e)
        {
            HasPropertyChanges(false);            
        }

        /// <summary>
        /// A box counts as changed only if its text parses and differs from its Tag; typing 4 into
        /// X beside untouched Y and Z changes X alone.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            bool hasChanges = false;
            double x = initialValue.X;
            double y = initialValue.Y;
            double z = initialValue.Z;
            double val = 0;
            if (double.TryParse(txtX.textBox.Text, out val))
            {
                if (txtX.textBox.Text != (string)txtX.textBox.Tag)
                {
                    hasChanges = true;
                    x = val;
                }
            }
            else if (!fromPropertyTimer)
            {
                // Unparsable text is restored from Tag only on focus loss, so timer calls leave a
                // half-typed entry such as "-" in place.
                txtX.textBox.Text = txtX.textBox.Tag.ToString();
            }


            if (double.TryParse(txtY.textBox.Text, out val))
            {
                if (txtY.textBox.Text != (string)txtY.textBox.Tag)
                {
                    hasChanges = true;
                    y = val;
                }
            }
            else if (!fromPropertyTimer)
            {
                txtY.textBox.Text = txtY.textBox.Tag.ToString();
            }

            if (double.TryParse(txtZ.textBox.Text, out val))
            {
                if (txtZ.textBox.Text != (string)txtZ.textBox.Tag)
                {
                    hasChanges = true;
                    z = val;
                }
            }
            else if (!fromPropertyTimer)
            {
                txtZ.textBox.Text = txtZ.textBox.Tag.ToString();
            }

            Vector3 newV = new Vector3(x, y, z);

            if (hasChanges)
            {
                SaveToSelectedObjects(newV);
                // initialValue takes the saved vector and supplies the unchanged components on the
                // next call.
                initialValue = newV;
                return true;
            }
            return false;
        }

        protected override void SaveToSelectedObjects(object value)
        {
            // The undo snapshot is taken before any object changes and the redo snapshot after
            // FirePropertyChanged, so the pair brackets the whole edit.
            designer.UndoRedoHelper.CreateUndo(PullEntsFromInstanceInfo(designer.PropertyPanel.SelectedEntities), false);

            foreach (PropertyObject p in MyProperty.PropertyObjects)
            {
                // Each object keeps its own vector and only components whose box parses are
                // overwritten: objects with X of 1 and 5 keep them under "[...]" while a typed Y
                // of 3 goes to both.
                Vector3 v = (Vector3)p.defaultValue;

                double val = 0;
                if (double.TryParse(txtX.textBox.Text, out val))
                {
                    v.X = val;
                }
                if (double.TryParse(txtY.textBox.Text, out val))
                {
                    v.Y = val;
                }
                if (double.TryParse(txtZ.textBox.Text, out val))
                {
                    v.Z = val;
                }

                // defaultValue is updated along with the real property, so later SetTextFields
                // calls read the new value.
                p.defaultValue = v;
                p.propDesc.SetValue(p.ParentClass, v);
            }


            FirePropertyChanged(value);
            designer.UndoRedoHelper.CreateRedo(PullEntsFromInstanceInfo(designer.PropertyPanel.SelectedEntities), false);
            CreateUndoItem(null);
        }

        private void panel1_SizeChanged(object sender, EventArgs e)
        {
            // Splits panel1 into two equal boxes with a 4-pixel gap: a width of 169 gives 82-pixel
            // boxes at 0 and 86.
            int mid = 4;
            int w1 = (panel1.Width / 2) - 2;
            txtX.Width = w1;
            txtY.Width = w1;

            txtX.Left = 0;
            txtY.Left = txtX.Width + mid;
        }
    }
}
