/*
 * Column definition that produces both a WinForms grid column and a System.Data DataColumn, with a
 * read-only default value and cloning.
 */
using System.Windows.Forms;
using System.Data;


namespace IXRARIX.Project
{
    public interface ISOOSpaceConfigurationColumn
    {
        string Name { get; set; }
        string HeaderText { get; set; }
        string DefaultValue { get; }

        int Width { get; set; }
        float FillWeight { get; set; }

        DataGridViewColumn GetDataGridViewColumn();
        DataColumn GetDataColumn();

        SOOSpaceConfigurationColumn Clone();

        bool Equals(object obj);
    }
}
