/*
 * Converts a key binding between a KeyBinding XML element and a plain object; FromElement and
 * ToElement read and write the same two attributes, CommandTag and Value.
 */
using System.Xml.Linq;

namespace VisualLightingShortcutKeys.DataLayer
{
    public class KeyBindingModel
    {
        /// <summary>
        /// Both attributes are required, so a missing one makes the Value access throw.
        /// </summary>
        public static KeyBindingModel FromElement(XElement element)
        {
            var binding = new KeyBindingModel();

            binding.CommandTag = element.Attribute("CommandTag").Value;
            binding.Value = element.Attribute("Value").Value;

            return binding;
        }

        public string CommandTag;
        public string Value;

        public XElement ToElement()
        {
            var element = new XElement("KeyBinding");
            element.SetAttributeValue("CommandTag", CommandTag);
            element.SetAttributeValue("Value", Value);
            return element;
        }

    }
}
