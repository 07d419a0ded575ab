using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.Project;
using ProtoBuf;
using ProtoBuf.Meta;

namespace IXRARIX.Project
{
    /// <summary>
    /// Holds the lighting settings table (columns and one configuration per room type), the room
    /// assignments per configuration, and a serialized snapshot used to detect and cancel unsaved
    /// changes.
    /// </summary>
    public class SOODataManager : ISOODataManager, ISpaceConfigurationManager, IConfigurationColumnManager
    {
        private List<SOOSpaceConfigurationColumn> columns;
        private List<SOOSpaceConfiguration> configurations;
        /// <summary>
        /// Layout version passed to DefineMetaInfo when snapshots are made.
        /// </summary>
        public static readonly int CurrentProtoVersion = 1;
        private List<Design> designers;
        private Dictionary<int, bool> designerIdEnabledState;
        /// <summary>
        /// Keyed by DesignID and filled only for designs that have an entity manager.
        /// </summary>
        private Dictionary<int, List<Room>> designerRooms;

        //This one is for tracking whether data was saved. Only this class and derivatives should use it
        //If you need to restore data in the BaseDesigner, do it by hand in your derivative
        private SOODataManager restorePoint;
        /// <summary>
        /// Source of ids for new configuration rows. It is rebuilt from the highest stored Id after
        /// defaults load and after deserialization.
        /// </summary>
        private IDManager idManager = new IDManager(0);

        /// <summary>
        /// Maps a configuration id to the ids of rooms assigned to it. UpdateRoomAssignment keeps
        /// each room under only one configuration.
        /// </summary>
        private Dictionary<int, List<int>> configurationIdRoomIds;

        public SOODataManager()
        {
        }

        public SOODataManager(List<SOOSpaceConfigurationColumn> newSpaceConfigurationColumns,
            List<SOOSpaceConfiguration> newSooSpaceConfigurations,
            Dictionary<int, List<int>> newSooSpaceConfigurationIdRoomIds,
            Dictionary<int, bool> newDesignerIdEnabledState)
        {
            // The lists and dictionaries are kept by reference, so the caller's collections become
            // this manager's state.
            columns = newSpaceConfigurationColumns;
            configurations = newSooSpaceConfigurations;
            configurationIdRoomIds = newSooSpaceConfigurationIdRoomIds;
            designerIdEnabledState = newDesignerIdEnabledState;

            // Taken now so a freshly constructed manager reports no unsaved changes.
            SetRestorePoint();
        }

        public bool IsEmpty()
        {
            // Only the columns list decides emptiness. A manager built by the parameterless
            // constructor is empty until LoadDefaults or deserialization.
            return (columns == null);
        }

        /// <summary>
        /// Loads the default Space Configuration Columns, configurations, and id manager
        /// </summary>
        public void LoadDefaults()
        {
            columns = GetDefaultSpaceConfigurationColumns();
            configurations = GetDefaultSpaceConfigurations();
            configurationIdRoomIds = new Dictionary<int, List<int>>();

            foreach (SOOSpaceConfiguration sooSpaceConfiguration in configurations)
            {
                int configurationId;
                // Defaults always carry numeric Ids 0 to 23. The fallback only gives an id to the
                // room map entry, not to the configuration.
                if (!int.TryParse(sooSpaceConfiguration.GetColumnValueByName("Id"), out configurationId))
                {
                    configurationId = idManager.GetNewID();
                }
                configurationIdRoomIds.Add(configurationId, new List<int>());
            }

            // With the defaults, this seeds the id manager with 23, the highest default Id.
            idManager = new IDManager(configurations.Max(c => int.Parse(c.GetColumnValueByName("Id"))));
            // Marks the defaults as the saved state.
            SetRestorePoint();
        }

        /// <summary>
        /// Gets the default space configurations
        /// </summary>
        /// <returns></returns>
        public List<SOOSpaceConfiguration> GetDefaultSpaceConfigurations()
        {
            return new List<SOOSpaceConfiguration>
            {
                new SOOSpaceConfiguration(0, "Private Offices", new Dictionary<string, string>() { ["VacancyMode"] = "true", ["OccupancyMode"] = "false", ["SensorTimeoutPeriod"] = "10", ["HighLowOperation"] = "false", ["ScheduledOnAt"] = String.Empty, ["ScheduledOffAt"] = String.Empty, ["OverrideSwitch"] = "false", ["OnOffOnly"] = "false", ["DimmerSwitch"] = "true", ["KeySwitch"] = "false", ["SceneSwitch"] = "false", ["GraphicalWallStation"] = "false", ["IndoorOnOffOnly"] = "false", ["IndoorDimming"] = "false", ["LightLevelMaintainedAt"] = String.Empty, ["ExteriorPhotocellOnOff"] = "false" }),
        new SOOSpaceConfiguration(1, "Open Offices", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]="8:00AM", ["ScheduledOffAt"]="6:00PM", ["OverrideSwitch"]="true", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(2, "Open Offices", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="true", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(3, "Conference Rooms", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="false", ["KeySwitch"]="false", ["SceneSwitch"]="true", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(4, "Corridors", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]="8:00AM", ["ScheduledOffAt"]="6:00PM", ["OverrideSwitch"]="true", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(5, "Corridors", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="true", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="true", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(6, "Stairs", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]="8:00AM", ["ScheduledOffAt"]="6:00PM", ["OverrideSwitch"]="true", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(7, "Stairs", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="true", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="true", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(8, "Restrooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="true", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(9, "Break Rooms", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(10, "Kitchens", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(11, "Storage Rooms", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="false", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(12, "Warehouse", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="true", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="10", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(13, "Classrooms", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="true", ["DimmerSwitch"]="false", ["KeySwitch"]="false", ["SceneSwitch"]="true", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(14, "Gymnasium", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]="8:00AM", ["ScheduledOffAt"]="6:00PM", ["OverrideSwitch"]="true", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(15, "Auditorium", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]="8:00AM", ["ScheduledOffAt"]="6:00PM", ["OverrideSwitch"]="true", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="true", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]="30", ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(16, "Patient Rooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(17, "ICU Rooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(18, "Exam Rooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(19, "Workrooms", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(20, "Operating Rooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(21, "Xray Rooms", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(22, "Labs", new Dictionary<string, string>() { ["VacancyMode"]="true", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]="10", ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" }),
        new SOOSpaceConfiguration(23, "Nurse Station", new Dictionary<string, string>() { ["VacancyMode"]="false", ["OccupancyMode"]="false", ["SensorTimeoutPeriod"]=String.Empty, ["HighLowOperation"]="false", ["ScheduledOnAt"]=String.Empty, ["ScheduledOffAt"]=String.Empty, ["OverrideSwitch"]="false", ["OnOffOnly"]="false", ["DimmerSwitch"]="true", ["KeySwitch"]="false", ["SceneSwitch"]="false", ["GraphicalWallStation"]="false", ["IndoorOnOffOnly"]="false", ["IndoorDimming"]="false", ["LightLevelMaintainedAt"]=String.Empty, ["ExteriorPhotocellOnOff"]="false" })
            };
        }

        /// <summary>
        /// Creates a DataTable to be used in the SpaceConfigurationForm
        /// </summary>
        /// <returns>Returns a DataTable with columns and configurations created s
        /// pecifically to be loaded in the SpaceConfigurationForm</returns>
        public DataTable GetSpaceConfigurationsDataTable()
        {
            // Fill weights are recalculated before the columns build their DataColumns, in case
            // columns were added or removed.
            UpdateColumnFillWeights();

            DataTable newDataTable = new DataTable();

            foreach (SOOSpaceConfigurationColumn column in columns)
            {
                newDataTable.Columns.Add(column.GetDataColumn());
            }

            foreach (SOOSpaceConfiguration configuration in configurations)
            {
                var row = newDataTable.NewRow();

                foreach (SOOSpaceConfigurationColumn configurationColumn in columns)
                {
                    var value = configuration.GetColumnValueByName(configurationColumn.Name);
                    // Cells are addressed by column Name, so every configuration must answer
                    // GetColumnValueByName for each column name.
                    row[configurationColumn.Name] = value;
                }

                newDataTable.Rows.Add(row);
            }

            return newDataTable;
        }

        /// <summary>
        /// Gets a space configuration by its id
        /// </summary>
        /// <param name="id">The id of the space configuration</param>
        /// <returns>The space configuration</returns>
        public SOOSpaceConfiguration GetSpaceConfigurationById(int id)
        {
            // Each lookup parses every configuration's Id. A non-numeric Id throws
            // FormatException. Returns null when no configuration matches.
            return configurations.Find(s => int.Parse(s.GetColumnValueByName("Id")) == id);
        }

        /// <summary>
        /// Removes a space configuration by its id
        /// </summary>
        /// <param name="id">The id of the space configuration</param>
        public void RemoveSpaceConfigurationById(int id)
        {
            configurations.RemoveAll(s => int.Parse(s.GetColumnValueByName("Id")) == id);
            // Also drops the room assignments so the room map keeps one entry per live
            // configuration.
            configurationIdRoomIds.Remove(id);
        }

        /// <summary>
        /// Updates or Creates a space configuration depending on the column name and the id
        /// </summary>
        /// <param name="row">The data row to be updated</param>
        /// <param name="columnName">The name of the column to be updated</param>
        /// <returns>Returns a data row for the updated or newly created space configuration</returns>
        public DataRow UpdateSpaceConfiguration(DataRow row, string columnName)
        {
            int id;
            // A row just added in the grid has no Id yet, which marks it as new.
            bool isNewRow = row["Id"] == DBNull.Value || row["Id"] == null;
            int index = -1;

            // If we are creating a new row or if we are not editing the id, give it a new id
            if (isNewRow || !int.TryParse((string)row["Id"], out id))
            {
                id = idManager.GetNewID();
            }
            else
            {
                // Find the index of space configuration based on the id
                index = configurations.FindIndex(s => int.Parse(s.GetColumnValueByName("Id")) == id);
            }

            // Still negative when a new id was issued, or when the row's id matches no
            // configuration. Either way a configuration and an empty room list are created.
            if (index < 0)
            {
                // Create a new SooSpaceConfiguration and add it to our list
                configurations.Add(new SOOSpaceConfiguration(id));
                // Dictionary.Add throws if the id already has an entry, so issued ids must not
                // collide with existing ones.
                configurationIdRoomIds.Add(id, new List<int>());
                index = configurations.Count - 1;
            }

            // Get the space configuration based on the index
            SOOSpaceConfiguration sooSpaceConfiguration = configurations[index];

            if (isNewRow)
            {
                // Set the column values based on the data from the design
                for (int i = 1; i < columns.Count; i++) // Starts at 1 because we don't need to update the id
                {
                    string column = columns[i].Name;
                    // Empty cells take the column's DefaultValue.
                    string value = string.IsNullOrEmpty(row[i].ToString()) ? columns[i].DefaultValue : row[i].ToString();
                    sooSpaceConfiguration.SetColumnValueByName(column, value);
                }
            }
            else
            {
                // Get the column names
                var name = row[columnName].ToString();

                // Set the column values based on the data from the design
                sooSpaceConfiguration.SetColumnValueByName(columnName, name);

            }

            // Return a DataRow with the updated SooSpaceConfiguration
            var spaceConfigurationsDataTable = GetSpaceConfigurationsDataTable();
            // Returns null if no row has this id. Every Id cell must parse as an int.
            return spaceConfigurationsDataTable.Rows.Cast<DataRow>().FirstOrDefault(r => int.Parse((string)r["Id"]) == id);
        }

        /// <summary>
        /// Gets the note for a space configuration by the space configuration's id
        /// </summary>
        /// <param name="id">The id of the space configuration</param>
        /// <returns>The notes as a string</returns>
        public string GetSpaceConfigurationNotesById(int id)
        {
            var soo = configurations.Find(s => int.Parse(s.GetColumnValueByName("Id")) == id);
            // Throws NullReferenceException when no configuration has this id.
            return soo.Notes;
        }

        /// <summary>
        /// Sets the note for a space configuration by the space configuration's id
        /// </summary>
        /// <param name="id">The id of the space configuration</param>
        /// <param name="notes">The notes as a string</param>
        public void SetSpaceConfigurationNotesById(int id, string notes)
        {
            var soo = configurations.Find(s => int.Parse(s.GetColumnValueByName("Id")) == id);
            // The id must exist; otherwise this throws NullReferenceException.
            soo.Notes = notes;
        }

        /// <summary>
        /// Gets an array of space configurations that contain notes
        /// </summary>
        /// <returns>An array of space configurations</returns>
        public SOOSpaceConfiguration[] GetConfigurationWithDescriptions()
        {
            // Where never returns null, so this returns an empty array when no configuration has
            // notes.
            var notes = configurations.Where(x => !string.IsNullOrWhiteSpace(x.Notes));
            if (notes != null)
            {
                return notes.ToArray();
            }

            return null;
        }

        /// <summary>
        /// Gets the list of space configuration columns that are created by default
        /// </summary>
        /// <returns>A list of space configuration columns that are created by default</returns>
        public List<SOOSpaceConfigurationColumn> GetDefaultSpaceConfigurationColumns()
        {
            return new List<SOOSpaceConfigurationColumn>
            {
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "Id", "Id"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "Name", "Name"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "VacancyMode", "Occupancy Sensor: Vacancy Mode"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "OccupancyMode", "Occupancy Sensor: Occupancy Mode"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "SensorTimeoutPeriod", "Occupancy Sensor: \nSensor Timeout Period (in Minutes)"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "HighLowOperation", "Occupancy Sensor: High/Low Mode"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "ScheduledOnAt", "Time Schedule On Time"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "ScheduledOffAt", "Time Schedule Off Time"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "OverrideSwitch", "Override Switch: 2 Hr Timer"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "OnOffOnly", "Switch: On/Off Only"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "DimmerSwitch", "SwitchL On/Off & Dimming"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "KeySwitch", "Key Switch"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "SceneSwitch", "Scene Switch"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "GraphicalWallStation", "Graphical Wall Station"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "IndoorOnOffOnly", "Photocell: Indoor On/Off Only"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "IndoorDimming", "Photocell: Indoor On/Off & Dimming"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.Text, "LightLevelMaintainedAt", "Photocell: Light Level \n(FC at 2'-6\" A.F.F.)"),
                new SOOSpaceConfigurationColumn(SOODataColumnType.CheckBox, "ExteriorPhotocellOnOff", "Photocell: Exterior On/Off Only")
            };
        }

        /// <summary>
        /// Determines if a column name has already been taken
        /// </summary>
        /// <param name="name">The name to check if it already exists</param>
        /// <returns>A bool</returns>
        public bool IsColumnNameTaken(string name)
        {
            // Compares names exactly, so names that differ only in case count as different.
            return columns.Any(c => c.Name == name);
        }

        /// <summary>
        /// Creates a list of DataGridView columns that are derived from SooSpaceConfigurationColumns
        /// </summary>
        /// <returns>An array of DataGridViewColumns</returns>
        public DataGridViewColumn[] GetSpaceConfigurationColumns()
        {
            List<DataGridViewColumn> newList = new List<DataGridViewColumn>();
            UpdateColumnFillWeights();
            newList.AddRange(columns.Select(d => d.GetDataGridViewColumn()));

            // Column 0 is the Id, which users never see or edit.
            newList[0].ReadOnly = true;
            newList[0].Visible = false;

            return newList.ToArray();
        }

        /// <summary>
        /// Updates the Fill Weights in SooSpaceConfigurationColumn
        /// </summary>
        private void UpdateColumnFillWeights()
        {
            int textCount = 0;
            int checkBoxCount = 0;
            foreach (SOOSpaceConfigurationColumn column in columns)
            {
                switch (column.SOODataColumnType)
                {
                    case SOODataColumnType.Text:
                        textCount++;
                        break;
                    case SOODataColumnType.CheckBox:
                        checkBoxCount++;
                        break;
                }
            }

            // Text columns get 4.5 parts and check boxes 2.7, scaled so all weights add up to 100.
            // With the defaults (6 text, 12 check box), the total is 27 + 32.4 = 59.4 and the
            // scale is about 1.684. That gives about 7.58 per text column and 4.55 per check box.
            // Other column types get no new weight.
            var total = textCount * 4.5f + checkBoxCount * 2.7f;
            var scalingFactor = 100f / total;

            // Puts the columns in the same proportion in the dataGridView
            foreach (SOOSpaceConfigurationColumn column in columns)
            {
                switch (column.SOODataColumnType)
                {
                    case SOODataColumnType.Text:
                        column.FillWeight = 4.5f * scalingFactor;
                        break;
                    case SOODataColumnType.CheckBox:
                        column.FillWeight = 2.7f * scalingFactor;
                        break;
                }
            }
        }

        /// <summary>
        /// Creates a space configuration column
        /// </summary>
        /// <param name="newColumnType">The column to be created</param>
        /// <param name="newColumnName">The name of the column</param>
        /// <param name="newColumnHeaderText">The header text for the column</param>
        /// <returns></returns>
        public SOOSpaceConfigurationColumn CreateSpaceConfigurationColumn(SOODataColumnType newColumnType, string newColumnName, string newColumnHeaderText)
        {
            // The name is not checked for uniqueness here; IsColumnNameTaken is the check callers
            // have.
            SOOSpaceConfigurationColumn columnToAdd = new SOOSpaceConfigurationColumn(newColumnType, newColumnName, newColumnHeaderText);
            columns.Add(columnToAdd);

            foreach (SOOSpaceConfiguration config in configurations)
            {
                // Existing rows get an empty value for text columns and "false" for others, so new
                // check boxes start unchecked.
                config.SetColumnValueByName(newColumnName, newColumnType == SOODataColumnType.Text ? string.Empty : "false");
            }
            return columnToAdd;
        }

        /// <summary>
        /// Removes a space configuration column by its name
        /// </summary>
        /// <param name="name">The name of the column to remove</param>
        public void RemoveSpaceConfigurationColumnByName(string name)
        {
            // No one should be able to delete these columns
            if (name != "Id" && name != "Name")
            {
                // Id and Name stay in the column list.
                columns.RemoveAll(c => c.Name == name);

                foreach (SOOSpaceConfiguration config in configurations)
                {
                    config.RemoveColumnByName(name);
                }
            }
        }

        /// <summary>
        /// Updates a space configuration column by the DataGridViewColumn from the dataGridView
        /// </summary>
        /// <param name="column">A DataGridViewColumn</param>
        public void UpdateSpaceConfigurationColumn(DataGridViewColumn column)
        {
            // You should not be able to edit these columns
            if (column.Name == "Id" || column.Name == "Name")
            {
                return;
            }

            var sooSpaceConfigurationColumn = columns.Find(col => col.Name == column.Name);

            // Grid columns with no matching stored column are ignored.
            if (sooSpaceConfigurationColumn == null)
            {
                return;
            }

            // Remove and readd to keep proper order in dataGridView
            int columnIndex = columns.IndexOf(sooSpaceConfigurationColumn);
            columns.Remove(sooSpaceConfigurationColumn);
            sooSpaceConfigurationColumn.FillWeight = column.FillWeight;
            sooSpaceConfigurationColumn.HeaderText = column.HeaderText;
            sooSpaceConfigurationColumn.Name = column.Name;
            sooSpaceConfigurationColumn.Width = column.Width;
            // DisplayIndex must not exceed the remaining count, or Insert throws
            // ArgumentOutOfRangeException.
            columns.Insert(column.DisplayIndex < 0 ? columnIndex : column.DisplayIndex, sooSpaceConfigurationColumn);
        }

        /// <summary>
        /// Loads the designers and rooms from the model controller
        /// </summary>
        /// <param name="newDesigners">The designers in the project</param>
        public void LoadProjectData(List<Design> newDesigners)
        {
            designers = newDesigners;
            // Every reload resets all drawings to enabled and discards earlier enabled states.
            designerIdEnabledState = new Dictionary<int, bool>();
            designerRooms = new Dictionary<int, List<Room>>();

            foreach (Design design in designers)
            {
                var baseDesigner = design.GetLayoutDesigner();
                // Designs without a layout designer or entity manager get no entry. They are left
                // out of room tables and the drawing menu.
                if (baseDesigner?.EntManager != null)
                {
                    designerIdEnabledState.Add(design.DesignID, true);

                    var rooms = baseDesigner.EntManager.GetRooms();
                    designerRooms.Add(design.DesignID, rooms);
                }
            }
        }

        /// <summary>
        /// Gets the main room assignment DataTable by a configuration id
        /// </summary>
        /// <param name="id">The id of the configuration</param>
        /// <returns>Returns the main room assignment DataTable</returns>
        public DataTable GetRoomAssignmentDataTableFromConfigurationId(int id)
        {
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add(new DataColumn("AssignedToConfiguration", typeof(bool)));
            dataTable.Columns.Add(new DataColumn("DrawingName", typeof(string)));
            dataTable.Columns.Add(new DataColumn("RoomName", typeof(string)));

            foreach (Design designer in designers)
            {
                // Disabled drawings are hidden from the room grid.
                if (designerRooms.ContainsKey(designer.DesignID) && designerIdEnabledState[designer.DesignID])
                {
                    foreach (Room room in designerRooms[designer.DesignID])
                    {
                        DataRow dataRow = dataTable.NewRow();
                        // The configuration id must have an entry in the room map, or this throws
                        // KeyNotFoundException.
                        dataRow["AssignedToConfiguration"] = configurationIdRoomIds[id].Contains(room.ID);
                        dataRow["DrawingName"] = designer.Title;
                        dataRow["RoomName"] = room.Label;
                        dataTable.Rows.Add(dataRow);
                    }
                }
            }

            return dataTable;
        }

        /// <summary>
        /// Gets the state of a designer based on its id
        /// </summary>
        /// <param name="id">The id of the designer</param>
        /// <returns>Returns a bool, false means the designer is disabled, true means the designer is enabled</returns>
        public bool GetDesignerEnabledStateById(int id)
        {
            return designerIdEnabledState[id];
        }

        /// <summary>
        /// Sets the state of a designer based on its id
        /// </summary>
        /// <param name="designerId">The designer's id</param>
        /// <param name="newEnabledState">A bool, false disables the designer, true enables the designer</param>
        public void SetDesignerEnabledStateById(int designerId, bool newEnabledState)
        {
            designerIdEnabledState[designerId] = newEnabledState;
        }

        /// <summary>
        /// Creates an array of ToolStripMenuItems based on the designers in the project and if they have rooms in them
        /// </summary>
        /// <returns>Returns an array of ToolStripMenuItems</returns>
        public ToolStripMenuItem[] GetRoomGridDrawingContextMenuItems()
        {
            List<ToolStripMenuItem> drawingNames = new List<ToolStripMenuItem>();
            foreach (Design designer in designers)
            {
                // Only drawings whose rooms were loaded appear in the menu. The item Name holds
                // the DesignID so the handler can map it back.
                if (designerRooms.ContainsKey(designer.DesignID))
                {
                    var toolStripMenuItem = new ToolStripMenuItem()
                    {
                        Name = designer.DesignID.ToString(),
                        Text = designer.Title,
                        Checked = designerIdEnabledState[designer.DesignID]
                    };
                    drawingNames.Add(toolStripMenuItem);
                }
            }

            return drawingNames.ToArray();
        }

        /// <summary>
        /// Updates a room assignment
        /// </summary>
        /// <param name="designerName">The designer's name</param>
        /// <param name="roomName">The room's name</param>
        /// <param name="configurationId">The configuration's id</param>
        /// <param name="assigned">A bool to determine if the room is assigned</param>
        public void UpdateRoomAssignment(string designerName, string roomName, int configurationId, bool assigned)
        {
            // Drawings are matched by title and rooms by label, and the first match wins. An
            // unknown title or label throws NullReferenceException.
            int designerId = designers.Find(d => d.Title == designerName).DesignID;

            if (!designerRooms.ContainsKey(designerId))
            {
                return;
            }

            int roomId = designerRooms[designerId].Find(r => r.Label == roomName).ID;

            // Find the configurations it is already in and remove it
            foreach (KeyValuePair<int, List<int>> kvp in configurationIdRoomIds)
            {
                if (kvp.Key != configurationId)
                {
                    kvp.Value.Remove(roomId);
                }
            }

            // Add it to the configuration specified
            if (!assigned)
            {
                configurationIdRoomIds[configurationId].Remove(roomId);
            }
            else if (!configurationIdRoomIds[configurationId].Contains(roomId))
            {
                configurationIdRoomIds[configurationId].Add(roomId);
            }
        }

        /// <summary>
        /// Sets the restore point
        /// If you are trying to restore the base, use this as a reference for how to make a deep copy of
        /// values
        /// </summary>
        public void SetRestorePoint()
        {
            // A fresh type model is built each time so the shared default model is left untouched.
            // Only the members registered in MetaInfoVersion1 (columns, configurations,
            // configurationIdRoomIds) are captured. Designers, rooms, enabled states and the id
            // manager are not part of the snapshot.
            RuntimeTypeModel proto = TypeModel.Create();
            DefineMetaInfo(proto, CurrentProtoVersion);
            restorePoint = ProtobufHelper<SOODataManager>.ProtoDeepCopy(this, proto);
        }

        /// <summary>
        /// Returns whether or not there are unsaved changes
        /// </summary>
        /// <returns></returns>
        public bool IsSaved()
        {
            // Count checks come first as a quick exit; the loops below only test membership. Order
            // is not compared, so columns reordered without other changes still count as saved,
            // provided Equals ignores position.
            if (restorePoint.columns.Count != columns.Count)
            {
                return false;
            }
            else if (restorePoint.configurations.Count != configurations.Count)
            {
                return false;
            }
            else if (restorePoint.configurationIdRoomIds.Count != configurationIdRoomIds.Count)
            {
                return false;
            }

            foreach (SOOSpaceConfigurationColumn column in columns)
            {
                // Relies on the column and configuration Equals overrides to compare values, since
                // the snapshot holds different instances.
                if (!restorePoint.columns.Any(rc => rc.Equals(column)))
                {
                    return false;
                }
            }

            foreach (SOOSpaceConfiguration config in configurations)
            {
                if (!restorePoint.configurations.Any(rc => rc.Equals(config)))
                {
                    return false;
                }
            }

            foreach (KeyValuePair<int, List<int>> kvp in configurationIdRoomIds)
            {
                // A key present now but missing or null in the snapshot means the assignments
                // changed.
                if (!restorePoint.configurationIdRoomIds.ContainsKey(kvp.Key) || restorePoint.configurationIdRoomIds[kvp.Key] == null || restorePoint.configurationIdRoomIds[kvp.Key].Count != kvp.Value.Count)
                {
                    return false;
                }

                // With equal counts, every current room id must appear in the snapshot's list for
                // that configuration.
                if (kvp.Value.Any(rId => restorePoint.configurationIdRoomIds[kvp.Key].All(rcrid => rcrid != rId)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Cancels any changes made
        /// </summary>
        public void Cancel()
        {
            // Adopts the snapshot's own objects, then takes a fresh snapshot so later edits are
            // compared against separate copies.
            // Designer enabled states are not rolled back.
            columns = restorePoint.columns;
            configurations = restorePoint.configurations;
            configurationIdRoomIds = restorePoint.configurationIdRoomIds;
            SetRestorePoint();
        }

        /// <summary>
        /// Registered in MetaInfoVersion1 as the protobuf after-deserialize callback, so it also
        /// runs on the snapshot copy made by SetRestorePoint. It repairs the room map so it has
        /// exactly one non-null list per existing configuration id.
        /// </summary>
        protected void OnDeserialized()
        {
            if (configurationIdRoomIds == null || configurations == null)
            {
                return;
            }

            // Rebuilds the id source from the highest stored Id so new rows continue after loaded
            // ones. Every configuration must have a numeric Id, and there must be at least one
            // configuration, or Max throws.
            idManager = new IDManager(configurations.Max(c => int.Parse(c.GetColumnValueByName("Id"))));

            // Handle nulls & create stacks of ints so we can clean up later without changing our enumerator
            Stack<int> keysToDelete = new Stack<int>();
            Stack<int> keysToAddNewKvpTo = new Stack<int>();
            foreach (var configId in configurationIdRoomIds.Keys)
            {
                if(configurationIdRoomIds[configId] == null)
                {
                    keysToAddNewKvpTo.Push(configId);
                }

                // A key whose configuration no longer exists is dropped, so lookups by
                // configuration id only see live rows.
                if (configurations.FirstOrDefault(s => int.Parse(s.GetColumnValueByName("Id")) == configId) == null)
                {
                    keysToDelete.Push(configId);
                }
            }

            // Replace missing room lists
            while(keysToAddNewKvpTo.Count > 0)
            {
                var key = keysToAddNewKvpTo.Pop();
                configurationIdRoomIds[key] = new List<int>();
            }

            // Delete unnecessary stuff
            while (keysToDelete.Count > 0)
            {
                var key = keysToDelete.Pop();
                configurationIdRoomIds.Remove(key);
            }
        }

        public static RuntimeTypeModel DefineMetaInfo(RuntimeTypeModel model, int version)
        {
            // A null model falls back to the shared default model, which is then modified.
            if (model == null) model = RuntimeTypeModel.Default;
            // Every version number currently maps to the version 1 layout.
            switch (version)
            {
                default:
                    model = MetaInfoVersion1(model);
                    break;
            }
            return model;
        }

        /// <summary>
        /// This is convenient for troubleshooting, but also should be a standardized format for infromation passed
        /// between modules within a program such as this, which should be the spirit of the protocols
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        public static RuntimeTypeModel MetaInfoVersion1(RuntimeTypeModel model)
        {
            // Returns early when the model was already set up, so calling this twice on one model
            // is harmless.
            if (model.IsDefined(typeof(SOODataManager))) return model;

            // The numbers are protobuf field tags in saved data. Changing or reusing one makes
            // existing saved projects read into the wrong member, so only add new numbers.
            var sfMeta = model.Add(typeof(SOOSpaceConfigurationColumn), false);
            sfMeta.Add(1, "FillWeight");
            sfMeta.Add(2, "HeaderText");
            sfMeta.Add(3, "Name");
            sfMeta.Add(4, "SOODataColumnType");
            sfMeta.Add(5, "Width");

            var visitedMeta = model.Add(typeof(SOOSpaceConfiguration), false);
            visitedMeta.Add(3, "Notes");
            visitedMeta.Add(4, "columnValues");

            // Only these three members of the manager are persisted. The manager's own tags are 2,
            // 4 and 6.
            var dmMeta = model.Add(typeof(SOODataManager), false);
            dmMeta.Add(2, "columns");
            dmMeta.Add(4, "configurations");
            dmMeta.Add(6, "configurationIdRoomIds");
            // Hooks OnDeserialized as the after-deserialize callback.
            dmMeta.SetCallbacks(null, null, null, "OnDeserialized");
            return model;
        }
    }
}
