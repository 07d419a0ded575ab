namespace IXRARIX.Common.WindowsControls
{
    /// <summary>
    /// A combo box entry: the text shown and the value it stands for.
    /// </summary>
    public class ComboboxItem
    {
        public ComboboxItem(string text, object value)
        {
            Text = text;
            Value = value;
        }

        public string Text { get; set; }

        public object Value { get; set; }

        public override string ToString()
        {
            return Text;
        }
    }
}
