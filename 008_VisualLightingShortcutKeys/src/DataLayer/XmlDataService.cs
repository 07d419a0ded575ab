/*
 * Loads key bindings and commands from XML files and writes key bindings back. A missing file
 * reads as an empty list.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace VisualLightingShortcutKeys.DataLayer {
    public class XmlDataService {
        public IEnumerable<KeyBindingModel> ReadKeyBindingModels(string filePath) {
            try {
                var xElement = XElement.Load(filePath);
                // Descendants matches "KeyBinding" elements at any depth. The query is deferred,
                // so FromElement runs only when the caller enumerates it, outside this try block.
                return from element in xElement.Descendants("KeyBinding") select KeyBindingModel.FromElement(element);
            } catch (FileNotFoundException) {
                return new List<KeyBindingModel>();
            }
        }

        public void SaveKeyBindingModels(string filePath, IEnumerable<KeyBindingModel> keyBindingModels) {
            var xDocument = new XDocument();
            var keyBindingsElement = new XElement("KeyBindings");
            xDocument.Add(keyBindingsElement);

            // Deferred as well; ToElement runs for each model when Add enumerates the query.
            var keyBindingElements = from model in keyBindingModels select model.ToElement();

            keyBindingsElement.Add(keyBindingElements);
            // The document has a single KeyBindings root holding one element per model.
            xDocument.Save(filePath);
        }

        public IEnumerable<CommandModel> ReadCommandModels(string filePath) {
            try {
                var xElement = XElement.Load(filePath);
                return from element in xElement.Descendants("Command") select CommandModel.FromElement(element);
            } catch (FileNotFoundException) {
                return new List<CommandModel>();
            }
        }
    }
}
