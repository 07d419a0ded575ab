/*
 * Contract for managing the columns of a space configuration grid, covering default columns, name
 * checks, creation, removal and updates. It works with both SOO column objects and WinForms
 * DataGridViewColumn values.
 */
using System.Collections.Generic;

using System.Windows.Forms;


namespace IXRARIX.Project
{
    public interface IConfigurationColumnManager
    {

        List<SOOSpaceConfigurationColumn> GetDefaultSpaceConfigurationColumns();
        bool IsColumnNameTaken(string name);
        DataGridViewColumn[] GetSpaceConfigurationColumns();
        SOOSpaceConfigurationColumn CreateSpaceConfigurationColumn(SOODataColumnType newColumnType, string newColumnName, string newColumnHeaderText);
        void RemoveSpaceConfigurationColumnByName(string name);
        void UpdateSpaceConfigurationColumn(DataGridViewColumn column);

    }
}
