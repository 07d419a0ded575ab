/*
 * Edits a single-valued property through a combo box whose items come from one of several sources:
 * an enum's values, same-type products in the project's schedule, fixed scale lists, or the layer
 * tree. RenderPropertyValue records the current value as text (and as an int for non-string
 * values), fills the list, then selects the matching item, or shows "[...]" when the selected
 * objects disagree. When the user picks an item, SelectedIndexChanged marks the value as changed
 * and saves at once through HasPropertyChanges. The isUpdating flag keeps selections made during
 * rendering from being treated as edits.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.Common;
using IXRARIX.Common.WindowsControls;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public partial class ComboProperty : BaseProperty
    {
        /// <summary>
        /// Chooses which branch of SetDataSource fills the combo box.
        /// </summary>
        public enum dataSources
        {
            enumeration, products, wires, scaleto, scalefrom, layers
        }

        #region ----- inherited properties & functions -----
        /// <summary>
        /// The current value as text, used to match an item by its text or its value.
        /// </summary>
        protected string initialValue;
        /// <summary>
        /// The current value as an int, or -1 for string and null values. The products branch looks
        /// up the current product by this ID and then overwrites it with that product's item index.
        /// </summary>
        protected int initialValueAsInt;
        /// <summary>
        /// Decides whether a pick is saved as item text or as a parsed int.
        /// </summary>
        bool isStringValue;

        public dataSources DataSource { get; set; }

        public ComboProperty()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Themes the combo box, applies the label, disables it for read-only properties and hooks
        /// the selection and key events.
        /// </summary>
        public ComboProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj, dataSources source) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            designer.project.settings.ThemeControl(comboBoxEx1);
            this.ApplyLabel(MyProperty.Name);
            comboBoxEx1.Enabled = !MyProperty.ReadOnly;
            this.DataSource = source;
            this.comboBoxEx1.SelectedIndexChanged += new EventHandler(this.ComboBoxEx1_SelectedIndexChanged);
            this.comboBoxEx1.KeyDown += new KeyEventHandler(this.ComboBoxEx1_KeyDown);
        }

        /// <summary>
        /// Swallows every key press, so typing never changes the text or the selection.
        /// </summary>
        private void ComboBoxEx1_KeyDown(object sender, KeyEventArgs e)
        {
            e.SuppressKeyPress = true;
            e.Handled = true;
        }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);
            this.isUpdating = true;

            this.initialValueAsInt = -1;
            this.isStringValue = false;
            // A null value leaves initialValue empty, so no item matches and nothing is selected.
            if (MyProperty.Value == null)
            {
                this.initialValue = "";
            }
            else
            {
                if (MyProperty.Value is string)
                {
                    this.initialValue = MyProperty.Value.ToString();
                    this.isStringValue = true;
                }
                else
                {
                    this.initialValue = MyProperty.Value.ToString();
                    // Any value that is not a string is unboxed as an int here.
                    this.initialValueAsInt = (int)MyProperty.Value;
                }
            }

            // Items must exist before the matching loop below.
            this.SetDataSource();

            if (allSelectionsTheSame)
            {
                // DropDownList only allows one of the listed items, which suits a single shared
                // value.
                this.comboBoxEx1.DropDownStyle = ComboBoxStyle.DropDownList;

                int x = 0;
                bool isSelected = false;

                foreach (ComboboxItem item in this.comboBoxEx1.Items)
                {
                    // Text is tried first. Enum values match here, because an enum's ToString is
                    // its item's text. Non-string values then fall back to the item's Value; for a
                    // product with ID 12, initialValue "12" matches the item whose value is "12".
                    if (item.Text.ToString() == this.initialValue)
                    {
                        this.comboBoxEx1.SelectedIndex = x;
                        isSelected = true;
                        break;
                    }
                    else
                    {
                        if (this.isStringValue)
                        {
                            if (item.Text.ToString() == this.initialValue)
                            {
                                this.comboBoxEx1.SelectedIndex = x;
                                isSelected = true;
                                break;
                            }
                        }
                        else
                        {
                            if (item.Value.ToString() == this.initialValue)
                            {
                                this.comboBoxEx1.SelectedIndex = x;
                                isSelected = true;
                                break;
                            }
                        }
                    }
                    x++;
                }

                if (!isSelected)
                {
                    x++;
                }
            }
            else
            {
                string defaultMessage = "[...]";
                // DropDown style is needed so the placeholder text can be shown; a DropDownList
                // can only show a listed item.
                this.comboBoxEx1.DropDownStyle = ComboBoxStyle.DropDown;
                this.comboBoxEx1.Update();
                this.comboBoxEx1.Text = defaultMessage;
            }

            ValueChanged = false;
            this.isUpdating = false;
        }
        #endregion

        /// <summary>
        /// Adds items to the combo box for the current DataSource. Each item carries display text
        /// and a value string that HasPropertyChanges parses back.
        /// </summary>
        private void SetDataSource()
        {
            int x = 0;
            if (this.DataSource == dataSources.enumeration)
            {
                Type type = this.MyProperty.PropertyObjects[0].propDesc.PropertyType;
                foreach (object item in Enum.GetValues(type))
                {
                    // Text is the enum name and the value is its underlying number, such as "Left"
                    // and "0".
                    comboBoxEx1.Items.Add(new ComboboxItem(item.ToString(), ((int)item).ToString()));
                    x++;
                }
            }
            else if (this.DataSource == dataSources.products)
            {
                List<Product> productList = new List<Product>();
                // Products of all three listed types are gathered so the current one can be found
                // whatever its type.
                productList.AddRange(designer.project.ProductSchedule.GetSchedule(Product.ObjectType.Control));
                productList.AddRange(designer.project.ProductSchedule.GetSchedule(Product.ObjectType.Luminaire));
                productList.AddRange(designer.project.ProductSchedule.GetSchedule(Product.ObjectType.Wire));

                object thisObject = MyProperty.PropertyObjects[0].ParentClass;

                try
                {
                    Product currentProduct = null;
                    foreach (Product product in productList)
                    {
                        // Finds the current product by the ID taken from the property value.
                        if (product.ID == this.initialValueAsInt)
                        {
                            currentProduct = product;
                            break;
                        }
                    }

                    // If no product matches, an error is reported and the combo box gets no items.
                    if (currentProduct == null)
                    {
                        this.designer.UI.HandleError("Cannot set combo property. Unsupported object type: " + thisObject.GetType().ToString(), new Exception("Product not found"), "SetDataSource");
                        return;
                    }

                    this.initialValueAsInt = -1;
                    List<string> items = new List<string>();
                    // Items are listed by label; only products of the same type as the current one
                    // are shown.
                    productList.Sort((first, second) => string.Compare(first.Label, second.Label));

                    foreach (Product product in productList)
                    {
                        if (product.Type == currentProduct.Type)
                        {
                            // Shown as "Label : Catalog", except wires, which show only their
                            // label.
                            string displayText = string.Format("{0} : {1}", product.Label, product.Catalog);
                            if (product.Type == Product.ObjectType.Wire)
                            {
                                displayText = product.Label;
                            }

                            if (product.ID == currentProduct.ID && product.Label == currentProduct.Label)
                            {
                                // x is the index this product's item will get, since x only grows
                                // when an item is added.
                                this.initialValueAsInt = x;
                            }

                            bool found = false;
                            foreach (object item in this.comboBoxEx1.Items)
                            {
                                // An item whose string form matches existing text is not added,
                                // which avoids duplicate entries.
                                if (item.ToString() == displayText)
                                {
                                    found = true;
                                    break;
                                }
                            }

                            if (!found)
                            {
                                comboBoxEx1.Items.Add(new ComboboxItem(displayText, product.ID.ToString()));
                                x++;
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    this.designer.UI.HandleError("Cannot set combo property for " + thisObject.GetType().ToString(), exc, "SetDataSource");
                }
            }
            else if (this.DataSource == dataSources.scaleto)
            {
                // Fixed fraction strings; each is shown with a trailing quote mark and stored bare
                // as its value.
                string[] scales = { "1/64", "1/32", "1/16", "3/32", "1/8", "3/16", "1/4", "3/8", "1/2", "3/4", "1" };

                this.comboBoxEx1.DropDownStyle = ComboBoxStyle.DropDownList;

                foreach (string item in scales)
                {
                    comboBoxEx1.Items.Add(new ComboboxItem(item.ToString() + "\"", item));
                }
            }
            else if (this.DataSource == dataSources.scalefrom)
            {
                // Each integer is shown with a trailing apostrophe and stored as its plain number.
                int[] scales = { 1, 2, 4, 5, 8, 10, 12, 14, 16, 20, 25, 30, 35, 40, 50, 60, 80, 100, 150, 200, 300, 400, 600, 800, 1000, 1500, 2000,
                3000, 4000, 5000, 6000, 8000, 10000, 15000, 20000, 30000, 50000};

                this.comboBoxEx1.DropDownStyle = ComboBoxStyle.DropDownList;

                foreach (int item in scales)
                {
                    comboBoxEx1.Items.Add(new ComboboxItem(item.ToString() + "'", item.ToString()));
                }
            }
            else if (this.DataSource == dataSources.layers)
            {
                // Each top-level layer is added together with all of its descendants.
                foreach (Layer layer in designer.designManager.Entities.Layers.GetLayers)
                {
                    AddLayerToCombo(layer);
                }
            }
        }

        /// <summary>
        /// Adds a layer and then its children recursively, so each parent comes directly before its
        /// subtree.
        /// </summary>
        private void AddLayerToCombo(Layer aLayer)
        {
            comboBoxEx1.Items.Add(new ComboboxItem(aLayer.Name, aLayer.ID.ToString()));
            if (aLayer.HasChildren)
            {
                foreach (Layer childLayer in aLayer.GetChildren)
                {
                    AddLayerToCombo(childLayer);
                }
            }
        }

        #region ----- control functions -----

        private void ComboBoxEx1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selections set by RenderPropertyValue are not user edits.
            if (this.isUpdating)
                return;

            ValueChanged = true;
            // Saves at once instead of waiting for the property timer.
            this.HasPropertyChanges(false);
        }

        /// <summary>
        /// Saves the selected item when a change is pending and returns true; otherwise it returns
        /// false. The item's value must parse as an int, except for scaleto, whose fraction values
        /// never parse, so myValue stays 0. String properties save the item text, such as 3/16
        /// followed by a quote mark, and other properties save the parsed int. It returns true even
        /// when nothing was saved.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            if (ValueChanged)
            {
                ComboboxItem item = (ComboboxItem)comboBoxEx1.SelectedItem;
                int myValue = 0;
                if (int.TryParse(item.Value.ToString(), out myValue) || this.DataSource == dataSources.scaleto)
                {
                    this.initialValue = item.Text;
                    this.initialValueAsInt = myValue;

                    if (this.isStringValue)
                    {
                        SaveToSelectedObjects(item.Text);
                    }
                    else
                    {
                        SaveToSelectedObjects(myValue);
                    }
                }
                ValueChanged = false;
                return true;
            }
            return false;
        }
        #endregion

        private void lblLabel_Click(object sender, EventArgs e)
        {

        }
    }
}
