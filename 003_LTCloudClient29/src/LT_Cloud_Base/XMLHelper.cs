/*
 * Creates and reads child elements through an XmlDocument supplied at construction. New element
 * names are lowercased, and lookups lowercase both sides before comparing. Reads are therefore
 * case-insensitive, look only at direct children and take the first match.
 */
using System;
using System.Windows.Forms;
using System.Xml;

namespace LT_Cloud_Base
{
    public class XMLHelper
    {
        private XmlDocument xd;

        public XMLHelper(XmlDocument xmlDoc)
        {
            xd = xmlDoc;
        }

        /// <summary>
        /// Creates the element from the held document before appending it to parent; a null value
        /// is stored as empty text.
        /// </summary>
        public XmlNode AddChildNode(XmlNode parent, string name, string value)
        {
            XmlNode child = xd.CreateElement(name.ToLower());
            child.InnerText = value == null ? "" : value;
            parent.AppendChild((XmlNode)child);
            return (XmlNode)child;
        }

        /// <summary>
        /// Returns the first matching child's text, or an empty string when nothing matches or the
        /// scan throws, so missing and empty elements read alike.
        /// </summary>
        public string GetElementValue(XmlNode Node, string PropertyName)
        {
            string lowerName = PropertyName.ToLower();
            try
            {
                foreach (XmlNode node in Node.ChildNodes)
                {
                    if (node.Name.ToLower() == lowerName)
                    {
                        return node.InnerText;
                    }
                }
            }
            catch (Exception)
            {
                return "";
            }
            return "";
        }

        public XmlNode GetElement(XmlNode Node, string PropertyName)
        {
            string lowerName = PropertyName.ToLower();
            try
            {
                foreach (XmlNode node in Node.ChildNodes)
                {
                    if (node.Name.ToLower() == lowerName)
                    {
                        return node;
                    }
                }
            }
            catch (Exception)
            {
                return null;
            }
            return null;
        }
    }
}
