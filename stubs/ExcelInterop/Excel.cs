// A stand-in for Office's Excel COM interop (Microsoft.Office.Interop.Excel), written from its callers in this suite.
// There is no COM here: "new Application()" makes this class. Cells set on a sheet are written by SaveAs as an
// XML Spreadsheet 2003 file (which Excel and LibreOffice open); pasted pictures are only counted as shapes.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat
    {
        xlWorkbookNormal = -4143
    }

    public enum XlSaveAsAccessMode
    {
        xlNoChange = 1
    }

    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();

        public void Quit()
        {
        }
    }

    public class Workbooks
    {
        public Workbook Add(object template)
        {
            return new Workbook();
        }
    }

    public interface _Workbook
    {
        void SaveAs(object Filename, object FileFormat, object Password, object WriteResPassword, object ReadOnlyRecommended, object CreateBackup, XlSaveAsAccessMode AccessMode);

        void Close(object SaveChanges);
    }

    public class Workbook : _Workbook
    {
        private readonly Worksheet sheet = new Worksheet();

        /// <summary>
        /// Sheets are numbered from 1; the stand-in holds one.
        /// </summary>
        public Sheets Sheets
        {
            get { return new Sheets(sheet); }
        }

        public void SaveAs(object Filename, object FileFormat, object Password, object WriteResPassword, object ReadOnlyRecommended, object CreateBackup, XlSaveAsAccessMode AccessMode)
        {
            XmlWriterSettings settings = new XmlWriterSettings { Indent = true };
            using (XmlWriter w = XmlWriter.Create((string)Filename, settings))
            {
                const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
                w.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                w.WriteStartElement("Workbook", ss);
                w.WriteAttributeString("xmlns", "ss", null, ss);
                w.WriteStartElement("Worksheet", ss);
                w.WriteAttributeString("ss", "Name", ss, "Sheet1");
                w.WriteStartElement("Table", ss);
                foreach (var row in sheet.Values.GroupBy(c => c.Key.Item1).OrderBy(g => g.Key))
                {
                    w.WriteStartElement("Row", ss);
                    w.WriteAttributeString("ss", "Index", ss, row.Key.ToString(CultureInfo.InvariantCulture));
                    foreach (var cell in row.OrderBy(c => c.Key.Item2))
                    {
                        bool number = cell.Value is double || cell.Value is int;
                        w.WriteStartElement("Cell", ss);
                        w.WriteAttributeString("ss", "Index", ss, cell.Key.Item2.ToString(CultureInfo.InvariantCulture));
                        w.WriteStartElement("Data", ss);
                        w.WriteAttributeString("ss", "Type", ss, number ? "Number" : "String");
                        w.WriteString(Convert.ToString(cell.Value, CultureInfo.InvariantCulture));
                        w.WriteEndElement();
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                w.WriteEndElement();
                w.WriteEndElement();
                w.WriteEndElement();
            }
        }

        public void Close(object SaveChanges)
        {
        }
    }

    public class Sheets
    {
        private readonly Worksheet sheet;

        internal Sheets(Worksheet sheet)
        {
            this.sheet = sheet;
        }

        public object this[object index]
        {
            get { return Convert.ToInt32(index) == 1 ? sheet : null; }
        }
    }

    public class Worksheet
    {
        internal readonly Dictionary<Tuple<int, int>, object> Values = new Dictionary<Tuple<int, int>, object>();

        public Worksheet()
        {
            Cells = new Range(this, 0, 0);
        }

        public Range Cells { get; }

        public Shapes Shapes { get; } = new Shapes();

        /// <summary>
        /// Pastes the clipboard picture at the destination cell: counted as a shape.
        /// </summary>
        public void Paste(object Destination, object Link)
        {
            Shapes.List.Add(new Shape());
        }
    }

    public class Range
    {
        private readonly Worksheet sheet;
        private readonly int row, column;
        private readonly object value;

        internal Range(Worksheet sheet, int row, int column)
        {
            this.sheet = sheet;
            this.row = row;
            this.column = column;
        }

        private Range(object value)
        {
            this.value = value;
        }

        public static implicit operator Range(string value)
        {
            return new Range((object)value);
        }

        public static implicit operator Range(double value)
        {
            return new Range((object)value);
        }

        /// <summary>
        /// The cell at a row and column (from 1); setting it stores the value given.
        /// </summary>
        public Range this[object RowIndex, object ColumnIndex]
        {
            get { return new Range(sheet, Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)); }
            set { sheet.Values[Tuple.Create(Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex))] = value == null ? null : value.value; }
        }

        public object RowHeight { get; set; }

        public Range EntireColumn
        {
            get { return this; }
        }

        public object AutoFit()
        {
            return true;
        }
    }

    public class Shapes
    {
        internal readonly List<Shape> List = new List<Shape>();

        public int Count
        {
            get { return List.Count; }
        }

        public Shape Item(object index)
        {
            return List[Convert.ToInt32(index) - 1];
        }
    }

    public class Shape
    {
        public float Top { get; set; }

        public float Left { get; set; }
    }
}
