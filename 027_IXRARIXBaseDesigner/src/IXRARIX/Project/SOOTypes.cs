using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace IXRARIX.Project
{
    /// <summary>
    /// How a space configuration column shows and stores its values.
    /// </summary>
    public enum SOODataColumnType
    {
        Text,
        CheckBox
    }

    /// <summary>
    /// One row of the space configuration table: a named set of column values with notes.
    /// </summary>
    public interface ISOOSpaceConfiguration
    {
        string Name { get; }
        string Notes { get; set; }
        string GetColumnValueByName(string columnName);
        void SetColumnValueByName(string columnName, string strValue);
    }

    /// <summary>
    /// Keeps the sequence-of-operations data and tells whether it changed since the last save.
    /// </summary>
    public interface ISOODataManager
    {
        bool IsEmpty();
        void LoadDefaults();
        void LoadProjectData(List<Design> newDesigners);
        void SetRestorePoint();
        bool IsSaved();
        void Cancel();
    }

    /// <summary>
    /// Reads and edits the space configurations and their room assignments.
    /// </summary>
    public interface ISpaceConfigurationManager
    {
        DataTable GetSpaceConfigurationsDataTable();
        SOOSpaceConfiguration GetSpaceConfigurationById(int id);
        void RemoveSpaceConfigurationById(int id);
        DataRow UpdateSpaceConfiguration(DataRow row, string columnName);
        DataTable GetRoomAssignmentDataTableFromConfigurationId(int id);
        void UpdateRoomAssignment(string designerName, string roomName, int configurationId, bool assigned);
    }

    /// <summary>
    /// A column of the space configuration table: text, or a check box holding "true"/"false".
    /// </summary>
    public class SOOSpaceConfigurationColumn : ISOOSpaceConfigurationColumn
    {
        private SOOSpaceConfigurationColumn()
        {
        }

        public SOOSpaceConfigurationColumn(SOODataColumnType type, string name, string headerText)
        {
            SOODataColumnType = type;
            Name = name;
            HeaderText = headerText;
            Width = 100;
            FillWeight = 100;
        }

        public SOODataColumnType SOODataColumnType { get; set; }
        public string Name { get; set; }
        public string HeaderText { get; set; }
        public int Width { get; set; }
        public float FillWeight { get; set; }

        public string DefaultValue
        {
            get { return SOODataColumnType == SOODataColumnType.CheckBox ? "false" : string.Empty; }
        }

        public DataGridViewColumn GetDataGridViewColumn()
        {
            DataGridViewColumn column = SOODataColumnType == SOODataColumnType.CheckBox
                ? (DataGridViewColumn)new DataGridViewCheckBoxColumn()
                : new DataGridViewTextBoxColumn();
            column.Name = Name;
            column.DataPropertyName = Name;
            column.HeaderText = HeaderText;
            column.Width = Width;
            column.FillWeight = FillWeight;
            return column;
        }

        public DataColumn GetDataColumn()
        {
            return new DataColumn(Name, SOODataColumnType == SOODataColumnType.CheckBox ? typeof(bool) : typeof(string)) { Caption = HeaderText };
        }

        public SOOSpaceConfigurationColumn Clone()
        {
            return (SOOSpaceConfigurationColumn)MemberwiseClone();
        }

        public override bool Equals(object obj)
        {
            SOOSpaceConfigurationColumn rhs = obj as SOOSpaceConfigurationColumn;
            return rhs != null && rhs.Name == Name && rhs.HeaderText == HeaderText
                && rhs.SOODataColumnType == SOODataColumnType && rhs.Width == Width;
        }

        public override int GetHashCode()
        {
            return (Name ?? "").GetHashCode();
        }
    }
}
