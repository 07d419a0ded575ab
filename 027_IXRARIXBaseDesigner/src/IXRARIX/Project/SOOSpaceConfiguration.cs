/*
 * Stores a space configuration as a map of string column values plus free-form notes, with Id and
 * Name kept as ordinary columns. Values are read and written by column name. Reading an absent
 * column yields an empty string, and writing null stores an empty string. Clone copies the map
 * into a new instance. Equality and hashing look only at Id, Name and Notes.
 */
using System;
using System.Collections.Generic;

namespace IXRARIX.Project
{
    public class SOOSpaceConfiguration : ISOOSpaceConfiguration
    {
        public string Notes { get; set; }

        private Dictionary<string, string> columnValues { get; set; }

        public SOOSpaceConfiguration()
        {
            columnValues = new Dictionary<string, string>();
        }

        public SOOSpaceConfiguration(int id): this()
        {
            columnValues["Id"] = id.ToString();
        }
        /// <summary>
        /// Uses the caller's dictionary itself rather than a copy, so later changes through either
        /// reference reach both, and Id and Name are written into it.
        /// </summary>
        public SOOSpaceConfiguration(int id, string name, Dictionary<string, string> newColumnValues)
        {
            columnValues = newColumnValues == null ? new Dictionary<string, string>() : newColumnValues;

            columnValues["Id"] = id.ToString();
            columnValues["Name"] = name;
        }

        public string GetColumnValueByName(string columnName)
        {
            //no values in columnValues dictionary
            if (!columnValues.ContainsKey(columnName))
            {
                return string.Empty;
            }

            return columnValues[columnName];
        }

        public string Name { get { return GetColumnValueByName("Name"); } }

        public void SetColumnValueByName(string columnName, string strValue)
        {
            string newValue = strValue == null ? string.Empty : strValue;
            if (!columnValues.ContainsKey(columnName))
            {
                columnValues.Add(columnName, newValue);
                return;
            }

            columnValues[columnName] = newValue;
        }

        public bool RemoveColumnByName(string columnName)
        {
            return columnValues.Remove(columnName);
        }

        /// <summary>
        /// Returns null when Id is missing or not an int, for example "abc". Otherwise the clone
        /// gets its own map, so later edits to one do not reach the other.
        /// </summary>
        public SOOSpaceConfiguration Clone()
        {
            try
            {
                int id;
                // Throws when "Id" is absent; the catch turns that into a null result.
                if (!int.TryParse(columnValues["Id"], out id))
                    return null;

                SOOSpaceConfiguration clone = new SOOSpaceConfiguration(id, GetColumnValueByName("Name"), new Dictionary<string, string>(columnValues));
                clone.Notes = this.Notes;

                return clone;

            }
            catch(Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Other columns are ignored, and an absent Id or Name reads as an empty string on both
        /// sides.
        /// </summary>
        public override bool Equals(object obj)
        {
            SOOSpaceConfiguration rhs = obj as SOOSpaceConfiguration;
            if (rhs == null)
                return false;

            return
                rhs.GetColumnValueByName("Id") == GetColumnValueByName("Id") &&
                rhs.GetColumnValueByName("Name") == GetColumnValueByName("Name") &&
                rhs.Notes == Notes;
        }

        public override int GetHashCode()
        {
            // Hashes the same three values that Equals compares, so equal objects hash equally.
            // Unchecked lets the multiply-by-31 steps wrap on overflow.
            unchecked
            {
                int hash = GetColumnValueByName("Id").GetHashCode();
                hash = hash * 31 + GetColumnValueByName("Name").GetHashCode();
                hash = hash * 31 + (Notes == null ? 0 : Notes.GetHashCode());
                return hash;
            }
        }
    }
}
