/*
 * Holds one licence's fields and converts them to and from an XML element with one child per
 * property. ToXML builds a document with a license root and fills it through AddNodes. FromXML
 * loads text and reads the root through ReadNodes. Licenses.FromXML also calls ReadNodes on each
 * license child of its own document, so both helpers take any node. AddNodes and ReadNodes use the
 * same element names, so a licence written by one is read back by the other.
 */
using System;
using System.Xml;

namespace LT_Cloud_Base
{
    /// <summary>
    /// A licence as the licence server sends it and as License.lic stores it (encrypted XML,
    /// root "license", one lower-case element per property).
    /// </summary>
    public class License
    {
        /// <summary>
        /// Result of a licence check. The validators use the upper-case names, the client the
        /// others; each upper-case name is the same value as its pair.
        /// </summary>
        public enum licenseResults
        {
            /// <summary>
            /// The aliases share numbers, so Result.ToString() may write any name of a value;
            /// ReadNodes parses ignoring case, so each alias reads back to the same number.
            /// </summary>
            Active = 0,
            Valid = Active,
            VALID = Active,
            Expired = 1,
            EXPIRED = Expired,
            ConnectionError = 2,
            COULD_NOT_CONNECT = ConnectionError,
            LicenseNotFound = 3,
            INVALID = LicenseNotFound,
            Error = 4,
            GracePeriod = 5,
            Unlicenced = 6,
            ProductNotActivated = 7
        }

        /// <summary>
        /// With no element read, LicenseType stays SOFTWARE_ID and PaymentMethod stays ONLINE, the
        /// zero members.
        /// </summary>
        public enum licenseTypes { SOFTWARE_ID, Cloud, Fixed, Trial, Beta, Pro }

        public enum paymentMethod { ONLINE, OFFLINE }

        /// <summary>
        /// A new licence reports LicenseNotFound, the same number as INVALID, until a Result
        /// element says otherwise.
        /// </summary>
        public licenseResults Result { get; set; } = licenseResults.LicenseNotFound;
        public licenseTypes LicenseType { get; set; }
        public paymentMethod PaymentMethod { get; set; }
        public string StatusMessage { get; set; } = "";
        public string ProductID { get; set; } = "";
        public string ProductName { get; set; } = "";
        public string ProductVersion { get; set; } = "";
        public string LicenseNumber { get; set; } = "";
        public string SerialNumber { get; set; } = "";
        public string Activation { get; set; } = "";
        public string Email { get; set; } = "";
        public int UserID { get; set; }
        public int SeatID { get; set; }
        public string StartDate { get; set; } = "";
        public string ExpireDate { get; set; } = "";
        public string DeviceDate { get; set; } = "";
        public string DeviceName { get; set; } = "";
        public string DeviceMAC { get; set; } = "";

        /// <summary>
        /// Serialises through AddNodes under a new license root and returns the document's outer
        /// XML text.
        /// </summary>
        public string ToXML()
        {
            var xd = new XmlDocument();
            XmlNode root = xd.AppendChild(xd.CreateElement("license"));
            AddNodes(new XMLHelper(xd), root);
            return xd.OuterXml;
        }

        internal void AddNodes(XMLHelper h, XmlNode n)
        {
            // Enum and integer fields are written as their ToString text, which ReadNodes turns
            // back with Enum.Parse and int.TryParse.
            h.AddChildNode(n, "Result", Result.ToString());
            h.AddChildNode(n, "LicenseType", LicenseType.ToString());
            h.AddChildNode(n, "PaymentMethod", PaymentMethod.ToString());
            h.AddChildNode(n, "StatusMessage", StatusMessage);
            h.AddChildNode(n, "ProductID", ProductID);
            h.AddChildNode(n, "ProductName", ProductName);
            h.AddChildNode(n, "ProductVersion", ProductVersion);
            h.AddChildNode(n, "LicenseNumber", LicenseNumber);
            h.AddChildNode(n, "SerialNumber", SerialNumber);
            h.AddChildNode(n, "Activation", Activation);
            h.AddChildNode(n, "Email", Email);
            h.AddChildNode(n, "UserID", UserID.ToString());
            h.AddChildNode(n, "SeatID", SeatID.ToString());
            h.AddChildNode(n, "StartDate", StartDate);
            h.AddChildNode(n, "ExpireDate", ExpireDate);
            h.AddChildNode(n, "DeviceDate", DeviceDate);
            h.AddChildNode(n, "DeviceName", DeviceName);
            h.AddChildNode(n, "DeviceMAC", DeviceMAC);
        }

        /// <summary>
        /// Reads the elements of a "license" document; missing elements keep their defaults.
        /// </summary>
        public void FromXML(string xml)
        {
            var xd = new XmlDocument();
            // LoadXml throws XmlException on text that is not well-formed XML, before any field
            // changes.
            xd.LoadXml(xml);
            ReadNodes(new XMLHelper(xd), xd.DocumentElement);
        }

        internal void ReadNodes(XMLHelper h, XmlNode n)
        {
            string s = h.GetElementValue(n, "Result");
            // An empty value leaves the enum field as it was; a name that is not a member makes
            // Enum.Parse throw ArgumentException, with any fields read before it already set.
            if (s != "") Result = (licenseResults)Enum.Parse(typeof(licenseResults), s, true);
            s = h.GetElementValue(n, "LicenseType");
            if (s != "") LicenseType = (licenseTypes)Enum.Parse(typeof(licenseTypes), s, true);
            s = h.GetElementValue(n, "PaymentMethod");
            if (s != "") PaymentMethod = (paymentMethod)Enum.Parse(typeof(paymentMethod), s, true);
            // String fields are assigned straight from GetElementValue, without the empty test the
            // enum fields use.
            StatusMessage = h.GetElementValue(n, "StatusMessage");
            ProductID = h.GetElementValue(n, "ProductID");
            ProductName = h.GetElementValue(n, "ProductName");
            ProductVersion = h.GetElementValue(n, "ProductVersion");
            LicenseNumber = h.GetElementValue(n, "LicenseNumber");
            SerialNumber = h.GetElementValue(n, "SerialNumber");
            Activation = h.GetElementValue(n, "Activation");
            Email = h.GetElementValue(n, "Email");
            // int.TryParse sets i to 0 when the text does not parse, so a missing or malformed
            // UserID or SeatID reads as 0; i is then reused for SeatID.
            int.TryParse(h.GetElementValue(n, "UserID"), out int i);
            UserID = i;
            int.TryParse(h.GetElementValue(n, "SeatID"), out i);
            SeatID = i;
            StartDate = h.GetElementValue(n, "StartDate");
            ExpireDate = h.GetElementValue(n, "ExpireDate");
            DeviceDate = h.GetElementValue(n, "DeviceDate");
            DeviceName = h.GetElementValue(n, "DeviceName");
            DeviceMAC = h.GetElementValue(n, "DeviceMAC");
        }
    }
}
