/*
 * Attaches to an existing text box and, when numeric is true, lets through only digits, control
 * keys, characters of the current culture's decimal separator and the minus sign. When focus
 * leaves, it clamps a parsable value into MinValue..MaxValue. With numeric false, both handlers
 * are attached but do nothing.
 */
using System;
using System.Globalization;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    /// <summary>
    /// Keeps a property text box numeric: other keys are refused, and on leaving, a number outside
    /// MinValue..MaxValue is brought back inside them.
    /// </summary>
    public class TextHelper
    {
        private readonly TextBox textBox;
        private readonly bool numeric;

        public TextHelper(TextBox textBox, bool numeric)
        {
            this.textBox = textBox;
            this.numeric = numeric;
            // The full float range means no clamping happens until a caller narrows these bounds.
            MinValue = float.MinValue;
            MaxValue = float.MaxValue;
            textBox.KeyPress += TextBox_KeyPress;
            textBox.Leave += TextBox_Leave;
        }

        public float MinValue { get; set; }

        public float MaxValue { get; set; }

        private void TextBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (numeric && !char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar)
                && NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.IndexOf(e.KeyChar) < 0 && e.KeyChar != '-')
            {
                e.Handled = true;
            }
        }

        private void TextBox_Leave(object sender, EventArgs e)
        {
            double value;
            if (numeric && double.TryParse(textBox.Text, out value))
            {
                // Example: with MinValue 0 and MaxValue 100, leaving the box with 150 rewrites it
                // as "100", while 50 is left exactly as typed.
                double clamped = Math.Min(Math.Max(value, MinValue), MaxValue);
                if (clamped != value)
                {
                    textBox.Text = ((float)clamped).ToString();
                }
            }
        }
    }
}
