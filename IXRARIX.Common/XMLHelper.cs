/*
 * Writes values into XML with ToAttribute and ToNode and reads them back with the typed getters,
 * each of which finds a child through GetChildNode, takes its InnerText and parses it. Colours
 * make the round trip as a signed ARGB integer: ToNode writes ToArgb, and GetColorFromChildNode
 * parses it back through GetIntFromChildNode. Numbers are written with Convert.ToString and read
 * with TryParse, and both use the current culture. No reader throws on bad text; it gives the
 * caller's default or the type's zero value.
 */
using System;
using System.Drawing;
using System.Xml;

namespace IXRARIX.Common
{
    /// <summary>
    /// Reads and writes values as XML attributes and child elements; also usable as extension
    /// methods on the elements. Child names are matched without regard to case, and a missing
    /// child gives the default value.
    /// </summary>
    public static class XMLHelper
    {
        public static void ToAttribute(XmlElement element, string name, string value, XmlDocument doc)
        {
            XmlAttribute attr = doc.CreateAttribute(name);
            // A null value becomes an empty attribute, which GetIntFromAttribute and
            // GetFloatFromAttribute then read as 0.
            attr.Value = value ?? "";
            // Appending an attribute whose name the element already has replaces the old one, so
            // writing a name twice keeps the last value.
            element.Attributes.Append(attr);
        }

        /// <summary>
        /// Appends a child element holding the value; a colour is written as its ARGB number.
        /// </summary>
        public static XmlElement ToNode(this XmlElement parent, XmlDocument doc, string name, object value)
        {
            XmlElement child = doc.CreateElement(name);
            // Color is tested first because Convert.ToString of a Color gives its display text,
            // which the int parse could not read back; opaque red, for example, is written as
            // -65536.
            child.InnerText = value is Color ? ((Color)value).ToArgb().ToString() : Convert.ToString(value) ?? "";
            parent.AppendChild(child);
            return child;
        }

        public static XmlNode GetChildNode(this XmlNode node, string name)
        {
            // A null node gives null, so a getter called on the result of a failed lookup still
            // falls back to its default instead of throwing.
            if (node != null)
            {
                foreach (XmlNode child in node.ChildNodes)
                {
                    // Only direct children are searched and the first match in document order
                    // wins, so "Width" finds <width>.
                    if (string.Equals(child.Name, name, StringComparison.OrdinalIgnoreCase))
                    {
                        return child;
                    }
                }
            }
            return null;
        }

        public static string GetStringFromChildNode(this XmlNode node, string name, string defaultValue = "")
        {
            XmlNode child = GetChildNode(node, name);
            // A child that exists but is empty gives "" here, not the default.
            return child == null ? defaultValue : child.InnerText;
        }

        public static bool GetBoolFromChildNode(this XmlNode node, string name, bool defaultValue = false)
        {
            bool result;
            // Passing null as the default sends a missing child to TryParse as null, which fails,
            // so the caller's default is used; "True" or "false" in any case parse, but "1" does
            // not.
            return bool.TryParse(GetStringFromChildNode(node, name, null), out result) ? result : defaultValue;
        }

        public static int GetIntFromChildNode(this XmlNode node, string name, int defaultValue = 0)
        {
            int result;
            // Text such as "12.5", or a number outside Int32's range, fails the parse and gives
            // the default instead of a rounded or wrapped value.
            return int.TryParse(GetStringFromChildNode(node, name, null), out result) ? result : defaultValue;
        }

        public static double GetDoubleFromChildNode(this XmlNode node, string name, double defaultValue = 0)
        {
            double result;
            return double.TryParse(GetStringFromChildNode(node, name, null), out result) ? result : defaultValue;
        }

        public static Color GetColorFromChildNode(this XmlNode node, string name)
        {
            // There is no default here: a missing or unparsable child gives 0, that is
            // Color.FromArgb(0), which is fully transparent black.
            return Color.FromArgb(GetIntFromChildNode(node, name));
        }

        public static DateTime GetDateFromChildNode(this XmlNode node, string name)
        {
            DateTime result;
            // On failure TryParse leaves DateTime.MinValue, so a missing or bad date comes back as
            // MinValue.
            DateTime.TryParse(GetStringFromChildNode(node, name), out result);
            return result;
        }

        public static int GetIntFromAttribute(XmlElement element, string name)
        {
            int result;
            // GetAttribute gives "" for a missing attribute, so a null element and a missing,
            // empty or unparsable attribute all give 0.
            int.TryParse(element == null ? "" : element.GetAttribute(name), out result);
            return result;
        }

        public static float GetFloatFromAttribute(XmlElement element, string name)
        {
            float result;
            float.TryParse(element == null ? "" : element.GetAttribute(name), out result);
            return result;
        }
    }
}
