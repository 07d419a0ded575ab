/*
 * Writes the project's product schedule as an indented XML quote: a QUOTE/DATA root, an empty
 * QUOTEHDR, then QUOTELINE elements for group headings, assemblies, parts and regular products.
 * The constructor only stores the output path, project, include flags, grouping and design list.
 * Export opens the file, writes the fixed envelope and hands the writer to WriteProducts.
 * WriteProducts asks the schedule for grouped counts and emits the lines, using small helpers to
 * classify each product as luminaire or control and to add manufacturer fields.
 */
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Common;
using IXRARIX.Project;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace IXRARIX.CADImportExport
{
    public class AGILEExport
    {
        private List<Design> includedDesigns;
        private string mFilePath;
        private Project.Project mProject;
        private bool writeWires;
        private bool writeLuminaires;
        private bool writeControls;
        private ProductManager.SortingType grouping;

        /// <summary>
        /// Nothing is read or written here. The project and design list are only used when Export
        /// runs, so changes made to them before that call are reflected in the file.
        /// </summary>
        public AGILEExport(string outputFileName, Project.Project project, bool includeControls, bool includeLums, bool includeWires, ProductManager.SortingType grouping, List<Design> includedDesigns)
        {
            mFilePath = outputFileName;
            mProject = project;
            writeControls = includeControls;
            writeLuminaires = includeLums;
            writeWires = includeWires;
            this.grouping = grouping;
            this.includedDesigns = includedDesigns;
        }

        /// <summary>
        /// End elements must close in reverse order of their starts, so QUOTEHDR is closed before
        /// products are written inside DATA, and DATA and then QUOTE are closed afterwards. The
        /// method returns true once the writer is flushed and disposed; failures come out as
        /// exceptions rather than a false result.
        /// </summary>
        public bool Export()
        {
            XmlWriter xw;
            //Create an XmlWriterSettings object with the correct options.
            var settings = new XmlWriterSettings();
            settings.Indent = true;

            //Create the XmlWriter object and write some content.
            xw = XmlWriter.Create(mFilePath, settings);
            xw.WriteStartDocument();

            xw.WriteStartElement("QUOTE");

            xw.WriteStartElement("DATA");

            xw.WriteStartElement("QUOTEHDR");
            
            // PROJECTID and JOBNAME are written as empty elements.
            xw.WriteStartElement("PROJECTID");
            xw.WriteEndElement();
            
            xw.WriteStartElement("JOBNAME");
            xw.WriteEndElement();

            xw.WriteEndElement();
            WriteProducts(xw, mProject.ProductSchedule);
            // End DATA Element
            xw.WriteEndElement();

            // End QUOTE Element
            xw.WriteEndElement();

            // Ends the document.
            xw.WriteEndDocument();

            // Write the XML to file 
            xw.Flush();
            xw.Dispose();
            return true;
        }

        /// <summary>
        /// Each group yields optional GRP header lines and then its products: assembly parents as
        /// ASMB lines, each followed by PART lines, and parentless products as REG lines.
        /// LINENUMBER is only emitted for ByProduct grouping, where lineNumber is incremented once
        /// per numbered line written.
        /// </summary>
        private void WriteProducts(XmlWriter writer, ProductManager schedule)
        {

            int lineNumber = 0;
            // Product ids are only added under ByProduct grouping. In other groupings the skip
            // check below never fires, so a product may appear in several groups.
            var productsWritten = new HashSet<int>();

            bool isFlatGrouping = false;
            IEnumerable<IGrouping<string, ProductCount>> schGrouping = null;
            // Every case passes the same design list and include flags; only the schedule query
            // that forms the groups differs.
            switch (grouping)
            {
                case ProductManager.SortingType.ByDesign:
                    schGrouping = schedule.GetProjectQuantitiesByDesignGrouped(includedDesigns, writeControls, writeLuminaires, writeWires);
                    break;
                case ProductManager.SortingType.ByProduct:
                    isFlatGrouping = true;
                    schGrouping = schedule.GetProjectQuantitiesGrouped(includedDesigns, writeControls, writeLuminaires, writeWires);
                    break;
                case ProductManager.SortingType.ByRoom:
                    schGrouping = schedule.GetProjectQuantitiesByRoomGrouped(includedDesigns, writeControls, writeLuminaires, writeWires);
                    break;
                case ProductManager.SortingType.ByZone:
                    schGrouping = schedule.GetProjectQuantitiesByZoneGrouped(includedDesigns, writeControls, writeLuminaires, writeWires);
                    break;
            }

            // Limits ByProduct mode to at most one CAT5 header. It is written before the first
            // group whose products all have "CAT5" in their catalog.
            bool cat5Written = false;
            foreach (var groupedProducts in schGrouping)
            {
                // In grouped modes, each group starts with an empty GRP line followed by a GRP
                // line that carries the group key as its description.
                if (grouping != ProductManager.SortingType.ByProduct)
                {
                    writer.WriteStartElement("QUOTELINE");
                    writer.WriteElementString("LABELTYPE", "GRP");
                    writer.WriteEndElement();

                    writer.WriteStartElement("QUOTELINE");
                    writer.WriteElementString("LABELTYPE", "GRP");
                    // An empty key with wires enabled is labelled "CAT5 Estimate" only when every
                    // product in the group has "CAT5" in its catalog; otherwise the empty key is
                    // written unchanged.
                    if (writeWires && groupedProducts.Key.Equals(""))
                    {
                        //no wire design, provide a description of the CAT5 products
                        if (groupedProducts.All(x => x.Catalog.Contains("CAT5")))
                            writer.WriteElementString("DESCRIPTION", "CAT5 Estimate");
                        else
                            writer.WriteElementString("DESCRIPTION", groupedProducts.Key);
                    }
                    else
                    {
                        writer.WriteElementString("DESCRIPTION", groupedProducts.Key);
                    }
                    writer.WriteEndElement();
                }
                else if (writeWires && !cat5Written)
                {
                    //grouping found, write a description of the wires used
                    if (groupedProducts.All(x => x.Catalog.Contains("CAT5")))
                    {
                        writer.WriteStartElement("QUOTELINE");
                        writer.WriteElementString("LABELTYPE", "GRP");
                        writer.WriteEndElement();

                        writer.WriteStartElement("QUOTELINE");
                        writer.WriteElementString("LABELTYPE", "GRP");
                        writer.WriteElementString("DESCRIPTION", "CAT5 Estimate");
                        writer.WriteEndElement();
                        cat5Written = true;
                    }
                }
                foreach (var productCount in groupedProducts)
                {

                    if (productsWritten.Contains(productCount.product.ID))
                        continue;//product already written, probably in an assembly

                    if (grouping == ProductManager.SortingType.ByProduct)//duplicate products only allowed if designs are differentiated
                        productsWritten.Add(productCount.ProductID);

                    // Children of an assembly parent are looked up only within the current group,
                    // by matching ParentProductID.
                    if (productCount.IsParentProduct)
                    {
                        //if parentProduct != null, is part of Assembly
                        writer.WriteStartElement("QUOTELINE");
                        if (isFlatGrouping) writer.WriteElementString("LINENUMBER", (++lineNumber).ToString());

                        // This is captured before the parts increment lineNumber, so each PART can
                        // point back at its assembly. Outside ByProduct mode lineNumber stays 0,
                        // so PARENTLINENUMBER is 0 there.
                        var asmLineNumber = lineNumber;
                        writer.WriteElementString("LABELTYPE", "ASMB");
                        writer.WriteElementString("TYPE", productCount.Label);

                        //first, get the children of this parent
                        var children = new List<ProductCount>();
                        foreach (var c in groupedProducts)
                        {
                            if (c.ParentProductID == productCount.ProductID)
                                children.Add(c);
                        }

                        if (children.Count > 0)
                        {
                            // The assembly quantity is taken from the first child's Quantity.
                            var parentQuant = children[0].Quantity;
                            writer.WriteElementString("QUANTITY", parentQuant.ToString());
                            writer.WriteElementString("DESCRIPTION", productCount.Description);
                            writer.WriteEndElement();

                            // Children are collapsed by catalog: uniqueChildren keeps the last
                            // child seen for each catalog and numUnique counts them. For example,
                            // catalogs A, A, B with parentQuant 3 give A a QUANTITY of 6 and
                            // QUANTITYPER of 2, and B a QUANTITY of 3 and QUANTITYPER of 1.
                            var uniqueChildren = new Dictionary<string, ProductCount>();
                            var numUnique = new Dictionary<string, int>();
                            foreach (var child in children)
                            {
                                uniqueChildren[child.Catalog] = child;
                                if (numUnique.ContainsKey(child.Catalog)) numUnique[child.Catalog] += 1;
                                else numUnique[child.Catalog] = 1;
                            }
                            foreach (var uniq in uniqueChildren)//for each child part in this assembly
                            {
                                if (grouping == ProductManager.SortingType.ByProduct)//duplicate products only allowed if designs are differentiated
                                    productsWritten.Add(uniq.Value.ProductID);

                                writer.WriteStartElement("QUOTELINE");
                                if (isFlatGrouping) writer.WriteElementString("LINENUMBER", (++lineNumber).ToString());

                                writer.WriteElementString("LABELTYPE", "PART");
                                //total part quantity = parents * uniqueChildCount
                                writer.WriteElementString("QUANTITY", (numUnique[uniq.Key] * parentQuant).ToString());
                                writer.WriteElementString("QUANTITYPER", numUnique[uniq.Key].ToString());
                                writer.WriteElementString("DESCRIPTION", uniq.Value.Catalog);
                                // A luminaire with a non-empty VisualProductGUID gets MFG "ABL", a
                                // DIVMFG chosen by IsVisualSensor, and the GUID as PHOTOMETRY_ID.
                                // Without a GUID, MFG is written only if the product is also a
                                // control.
                                if (isLuminaire(uniq.Value.product))
                                {
                                    var lProps = getLuminaireProperties(uniq.Value.product);
                                    if (lProps.VisualProductGUID.Length > 0)
                                    {
                                        writer.WriteElementString("MFG", "ABL");
                                        if (lProps.IsVisualSensor)
                                        {
                                            writer.WriteElementString("DIVMFG", "CTRL");
                                        }
                                        else
                                        {
                                            writer.WriteElementString("DIVMFG", "HITK");
                                        }
                                        writer.WriteElementString("PHOTOMETRY_ID", lProps.VisualProductGUID);
                                    }
                                    else if (isControl(uniq.Value.product))
                                    {
                                        writer.WriteElementString("MFG", ManufacIsValid(uniq.Value.product));
                                        if (lProps.IsVisualSensor)
                                        {
                                            writer.WriteElementString("DIVMFG", "CTRL");
                                        }
                                    }
                                }
                                else if (isControl(uniq.Value.product))
                                {
                                    writer.WriteElementString("MFG", ManufacIsValid(uniq.Value.product));
                                    writer.WriteElementString("DIVMFG", "CTRL");
                                }
                                writer.WriteElementString("PARENTLINENUMBER", asmLineNumber.ToString());
                                writer.WriteEndElement();
                            }

                            // A luminaire parent flagged HasPole gets one extra placeholder PART,
                            // with one pole per assembly and the assembly's quantity.
                            if (isLuminaire(productCount.product) && getLuminaireProperties(productCount.product).HasPole)
                            {
                                writer.WriteStartElement("QUOTELINE");
                                if (isFlatGrouping) writer.WriteElementString("LINENUMBER", (++lineNumber).ToString());
                                writer.WriteElementString("LABELTYPE", "PART");
                                writer.WriteElementString("QUANTITY", parentQuant.ToString());
                                writer.WriteElementString("QUANTITYPER", "1");
                                writer.WriteElementString("DESCRIPTION", "POLE TO BE SPECIFIED");
                                writer.WriteElementString("PARENTLINENUMBER", asmLineNumber.ToString());
                                writer.WriteEndElement();
                            }
                        }
                        else
                        {
                            //a parent product that has no children
                            writer.WriteElementString("QUANTITY", productCount.Quantity.ToString());
                            // A parent with no children closes its ASMB line with its own quantity
                            // and its Catalog as description, and no PART lines follow.
                            writer.WriteElementString("DESCRIPTION", productCount.Catalog);
                            writer.WriteEndElement();
                        }

                    }
                    else if (productCount.ParentProductID <= 0)//regular product
                    {
                        // Only products with no positive parent id get REG lines; children are
                        // written solely through their parent's assembly block above.
                        writer.WriteStartElement("QUOTELINE");
                        if (isFlatGrouping) writer.WriteElementString("LINENUMBER", (++lineNumber).ToString());

                        writer.WriteElementString("LABELTYPE", "REG");
                        writer.WriteElementString("TYPE", productCount.Label);
                        writer.WriteElementString("QUANTITY", productCount.Quantity.ToString());
                        writer.WriteElementString("DESCRIPTION", productCount.Catalog);
                        // Unlike ASMB lines, REG lines carry Catalog as DESCRIPTION and
                        // Description as LINECOMMENT.
                        writer.WriteElementString("LINECOMMENT", productCount.Description);

                        if (isLuminaire(productCount.product))
                        {
                            var lProps = getLuminaireProperties(productCount.product);
                            if (lProps.VisualProductGUID.Length > 0)
                            {
                                writer.WriteElementString("MFG", "ABL");
                                if (lProps.IsVisualSensor)
                                {
                                    writer.WriteElementString("DIVMFG", "CTRL");
                                }
                                else
                                {
                                    writer.WriteElementString("DIVMFG", "HITK");
                                }
                                writer.WriteElementString("PHOTOMETRY_ID", lProps.VisualProductGUID);
                            }
                            else
                            {
                                // Here a luminaire without a GUID always gets MFG, unlike on the
                                // part lines above, where it also had to be a control.
                                writer.WriteElementString("MFG", ManufacIsValid(productCount.product));
                                if (lProps.IsVisualSensor)
                                {
                                    writer.WriteElementString("DIVMFG", "CTRL");
                                }
                            }
                        }
                        else if (isControl(productCount.product))
                        {
                            writer.WriteElementString("MFG", ManufacIsValid(productCount.product));
                            writer.WriteElementString("DIVMFG", "CTRL");
                        }

                        writer.WriteEndElement();
                    }
                }
            }
        }
        /// <summary>
        /// A product counts as a luminaire exactly when it carries a LuminaireProperties property.
        /// </summary>
        private bool isLuminaire(Product product)
        {
            var lProps = getLuminaireProperties(product);
            return lProps != null;
        }

        private LuminaireProperties getLuminaireProperties(Product product)
        {
            var lProps = product.GetProperty<LuminaireProperties>();
            if (lProps != null)
                return lProps;
            return null;
        }
        private bool isControl(Product product)
        {
            return product.Type == Product.ObjectType.Control;
        }

        private string ManufacIsValid(Product product)
        {
            // A null or empty manufacturer becomes an empty string, so the MFG element is still
            // written.
            return String.IsNullOrEmpty(product.Manufacturer) ? "" : product.Manufacturer;
        }
    }
}
