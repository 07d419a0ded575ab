using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.Common;
using ProtoBuf.Meta;
using System;
using System.IO;
using System.Linq;
using System.Xml;

namespace IXRARIX.BaseDesigner.EntityManager
{
    /// <summary>
    /// Entry point for the document to both have
    /// Entities which make up the geometry and anything extra like Layers.
    /// Also, maybe you want to define a Compatibility version?
    /// </summary>
    public class DesignManager
    {
        /// <summary>
        /// Product Manager to be set via project then passed in... Pass through object.
        /// </summary>
        private Project.ProductManager productMgr;

        /// <summary>
        /// Date of last modification to the Designer, maybe used to determine if document should be saved.
        /// </summary>
        public DateTime Modified;

        /// <summary>
        /// Entities, context of the entire draft... like Layers.
        /// </summary>
        public EntityManager Entities;

        /// <summary>
        /// Compatibility Version.
        /// </summary>
        private int currentCompatibility = 1;

        /// <summary>
        /// serialize version number.
        /// </summary>
        private int serializeVersion = 1;

        /// <summary>
        /// Construct with outside product manager.
        /// </summary>
        /// <param name="productMgr"></param>
        public DesignManager(Project.ProductManager productMgr)
        {
            this.productMgr = productMgr;
            Entities = new EntityManager(productMgr);// Pass this in and then get entities.
        }

        /// <summary>
        /// Open design.xml, this is the Designer Header File and 1 of 2 required entry points
        /// from which all else is found.
        /// </summary>
        /// <param name="scratchDirectory"></param>
        /// <param name="designer"></param>
        /// <returns></returns>
        public bool OpenXML(string scratchDirectory, BaseDesigner designer)
        {
            // Paths are built by plain concatenation, so scratchDirectory must already end with a
            // directory separator.
            string filename = scratchDirectory + "design.xml";
            if (File.Exists(filename))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.Load(filename);

                // If there is no root design element, elDesign is null and the attribute reads
                // below receive null.
                XmlElement elDesign = (XmlElement)xmlDoc.SelectSingleNode("/design");
                currentCompatibility = XMLHelper.GetIntFromAttribute(elDesign, "compatibility");
                // The serializer version is read as a float and truncated, so a stored value like
                // 2.7 becomes 2.
                serializeVersion = (int)XMLHelper.GetFloatFromAttribute(elDesign, "serializerversion");
                // Print settings are only read when the designer has a print controller; otherwise
                // the stored element is ignored.
                if (designer.PrintController != null)
                {
                    XmlNode printElement = XMLHelper.GetChildNode(elDesign, "printsettings");
                    designer.PrintController.Settings.FromXMLNode(printElement);
                }
            }
            // This returns true even when design.xml is missing, and the fields then keep their
            // existing values.
            return true;
        }

        /// <summary>
        /// Open design entities and process as necessary.
        /// </summary>
        /// <param name="scratchDirectory"></param>
        /// <param name="designer"></param>
        /// <returns></returns>
        public bool OpenEntities(string scratchDirectory, BaseDesigner designer)
        {
            // A fresh type model is created for each open and handed to the entity deserializer
            // along with the project's entity versioning value.
            RuntimeTypeModel metaInfo = ProtoBuf.Meta.TypeModel.Create();
            
            string filename = scratchDirectory + "entities.bin";
            if (File.Exists(filename))
            {
                // The loaded manager replaces the current one, so anything held on the old
                // instance is dropped.
                Entities = Entities.byteToObject(File.ReadAllBytes(filename), designer.project.Properties.Versioning.EntityManager, metaInfo);
                // The product manager is attached only after deserialization, because the loaded
                // instance does not carry the one passed to the constructor.
                Entities.SetProductManager(productMgr);// AFTER all scenarios are considered
                Entities.ParentDesignerID = designer.DesignerID;

                // create proper path for background images
                foreach (var ent in Entities.BackgroundEntities)
                {
                    var frame = ent as ImageFrame;
                    if (frame != null)
                    {
                        // Only the file name of a stored image path is kept, and it is re-rooted
                        // under the designer's resource folder. For example, a stored
                        // C:\old\plan.png becomes DesignerDataPath\resource\plan.png.
                        frame.Filename = Path.Combine(designer.DesignerDataPath, Path.Combine("resource", Path.GetFileName(frame.Filename)));
                        if (!string.IsNullOrEmpty(frame.SourcePDFFile))
                        {
                            frame.SourcePDFFile = Path.Combine(designer.DesignerDataPath, Path.Combine("resource", Path.GetFileName(frame.SourcePDFFile)));
                        }
                    }
                }
            }
            // A missing entities.bin is not an error, and the entities from the constructor stay
            // in place.
            return true;
        }


        /// <summary>
        /// Save and Design/Entity data.
        /// </summary>
        /// <param name="scratchDirectory"></param>
        /// <param name="designer"></param>
        /// <returns></returns>
        public bool Save(string scratchDirectory, BaseDesigner designer)
        {
            try
            {
                XmlWriterSettings xmlWriterSetting = new XmlWriterSettings();
                xmlWriterSetting.Indent = true;
                xmlWriterSetting.IndentChars = "\t";

                XmlDocument docOut = new XmlDocument();
                // The document starts from a literal skeleton, so the root design element always
                // exists for the attribute writes below.
                docOut.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\" ?><design></design>");

                XmlElement elDesign = (XmlElement)docOut.SelectSingleNode("/design");
                XMLHelper.ToAttribute(elDesign, "title", designer.Title, docOut);

                XMLHelper.ToAttribute(elDesign, "compatibility", currentCompatibility.ToString(), docOut);
                // The current EntityManager version is written here rather than the value read on
                // open, so saving an older file stamps it with the newer serializer version.
                XMLHelper.ToAttribute(elDesign, "serializerversion", EntityManager.CurrentVersion.ToString(), docOut);

                if (designer.PrintController != null)
                {
                    elDesign.AppendChild(designer.PrintController.Settings.ToXMLNode(docOut));
                }

                // A null encoding makes XmlTextWriter write UTF-8 by default.
                XmlTextWriter writer = new XmlTextWriter(scratchDirectory + "design.xml", null);
                writer.Formatting = Formatting.Indented;
                docOut.Save(writer);
                writer.Close();
                docOut = null;
            }
            catch (Exception e)
            {
                // A failure writing the XML is reported but does not stop the entity data from
                // being saved below.
                designer.UI.HandleError("Cannot save designer xml.", e, "");
            }

            string filename = scratchDirectory + "entities.bin";
            // Entities are written even if the header failed, and the method still returns true.
            Entities.SerializeToFile(filename, -1);

            return true;
        }
    }
}
