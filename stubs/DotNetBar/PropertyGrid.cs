// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// the property grid, on the WinForms PropertyGrid.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A PropertyGrid that reports changes by property name. PropertyTree holds a node
    /// per shown property (its text is the display name) for callers that look rows up.</summary>
    public class AdvPropertyGrid : PropertyGrid, ISupportInitialize
    {
        public AdvPropertyGrid()
        {
            base.PropertyValueChanged += (s, e) =>
            {
                var name = e.ChangedItem?.PropertyDescriptor?.Name ?? e.ChangedItem?.Label;
                // Raised here only after the WinForms grid has already applied the new value, and
                // with empty arguments; the library raises it before the value is set and passes
                // the property name and the new value.
                PropertyValueChanging?.Invoke(this, new PropertyValueChangingEventArgs());
                PropertyValueChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            };
            SelectedObjectsChanged += (s, e) => FillTree();
        }
        public AdvTree.AdvTree PropertyTree { get; } = new AdvTree.AdvTree();
        public Color GridLinesColor { get => LineColor; set => LineColor = value; }
        public new ePropertySort PropertySort
        {
            get => base.PropertySort == System.Windows.Forms.PropertySort.Alphabetical ? ePropertySort.Alphabetical : ePropertySort.Categorized;
            set => base.PropertySort = value == ePropertySort.Alphabetical ? System.Windows.Forms.PropertySort.Alphabetical : System.Windows.Forms.PropertySort.Categorized;
        }
        public ePropertySort SubPropertiesDefaultSort { get; set; }
        public new event PropertyChangedEventHandler PropertyValueChanged;
        public event PropertyValueChangingEventHandler PropertyValueChanging;
        public void BeginInit() { }
        public void EndInit() { }

        void FillTree()
        {
            PropertyTree.Nodes.Clear();
            if (SelectedObject == null) return;
            foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(SelectedObject))
                if (p.IsBrowsable) PropertyTree.Nodes.Add(new AdvTree.Node(p.DisplayName) { Tag = p });
        }
    }

    public class PropertyValueChangingEventArgs : EventArgs { }
    public delegate void PropertyValueChangingEventHandler(object sender, PropertyValueChangingEventArgs e);
}

namespace DevComponents.DotNetBar
{
    // Editor hints for the property grid; stored only.
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyIntegerEditorAttribute : Attribute
    {
        public PropertyIntegerEditorAttribute(int minValue, int maxValue) { MinValue = minValue; MaxValue = maxValue; }
        public int MinValue { get; }
        public int MaxValue { get; }
    }
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyDoubleEditorAttribute : Attribute
    {
        public PropertyDoubleEditorAttribute(double minValue, double maxValue) { MinValue = minValue; MaxValue = maxValue; }
        public double MinValue { get; }
        public double MaxValue { get; }
    }
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertySliderEditorAttribute : Attribute
    {
        public PropertySliderEditorAttribute(int minValue, int maxValue, bool labelVisible, int sliderWidth) { MinValue = minValue; MaxValue = maxValue; }
        public int MinValue { get; }
        public int MaxValue { get; }
    }
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyMultiChoiceEditorAttribute : Attribute
    {
        public PropertyMultiChoiceEditorAttribute(string choices) : this(choices, false) { }
        public PropertyMultiChoiceEditorAttribute(string choices, bool multiSelect) { Choices = choices; MultiSelect = multiSelect; }
        public string Choices { get; }
        public bool MultiSelect { get; }
    }
}
