/*
 * Builds one command record from an XML element, taking its category from the parent element's
 * Name attribute and every other field from the element's own attributes.
 */
using System.Xml.Linq;

namespace VisualLightingShortcutKeys.DataLayer
{
    public class CommandModel
    {
        public static CommandModel FromElement(XElement element)
        {
            // ID, Tag and Name must be present or reading their Value throws; a missing
            // Description or DefaultKeyBinding gives null, and a parent without a Name gives
            // "Unknown".
            var command = new CommandModel
            {
                Category =  element.Parent.Attribute("Name")?.Value ?? "Unknown",
                ID = element.Attribute("ID").Value,
                Tag = element.Attribute("Tag").Value,
                Name = element.Attribute("Name").Value,
                Description = element.Attribute("Description")?.Value,
                DefaultKeyBinding = element.Attribute("DefaultKeyBinding")?.Value
            };

            return command;
        }

        public string Category;
        public string ID;
        public string Tag;
        public string Name;
        public string Description;
        public string DefaultKeyBinding;
    }
}
