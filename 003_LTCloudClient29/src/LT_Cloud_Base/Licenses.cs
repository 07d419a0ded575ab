using System.Collections.Generic;
using System.Xml;

namespace LT_Cloud_Base
{
    /// <summary>
    /// A user's profile as the licence server sends it: the licences of the account, with the
    /// result of the request ("licenses" root, result and statusmessage, one "license" each).
    /// </summary>
    public class Licenses : List<License>
    {
        public enum resultTypes { Available, Error }

        public resultTypes Result { get; set; }
        public string StatusMessage { get; set; } = "";

        public void FromXML(string xml)
        {
            var xd = new XmlDocument();
            xd.LoadXml(xml);
            var h = new XMLHelper(xd);
            XmlNode root = xd.DocumentElement;
            string s = h.GetElementValue(root, "Result");
            if (s != "") Result = (resultTypes)System.Enum.Parse(typeof(resultTypes), s, true);
            StatusMessage = h.GetElementValue(root, "StatusMessage");
            foreach (XmlNode n in root.ChildNodes)
            {
                if (n.Name != "license") continue;
                var lic = new License();
                lic.ReadNodes(h, n);
                Add(lic);
            }
        }
    }
}
