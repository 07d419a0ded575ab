/*
 * Models a panel schedule in one of two layouts: relay columns built by CreateRelayPanel, or
 * numbered modules (relay groups) added through CreateGroupPanel and AddRelayGroup. Whether the
 * group list exists decides which layout IsRelayBased reports. Rows are RelayRow objects; a row
 * counts as spare by its Load text and as space by its Catalog text. The active, spare and space
 * counts sum over both columns, and the VA totals also include every group. DeepCopy duplicates
 * columns, groups and rows, so a copy can be edited on its own.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.BaseDesigner.Information
{
    public class PanelScheduleInfo
    {
        public enum ColumnTypes
        {
            Load,
            Zone,
            Line,
            Feed,
            Poles,
            Catalog,
            Voltage,
            Emergency,
            Row,
            Address,
            VAEstimate,
            VAMax,
            Phase
        }

        /// <summary>
        /// A null list means the relay-column layout. Once CreateGroupPanel or AddRelayGroup
        /// creates the list, IsRelayBased becomes false and Groups returns an array instead of
        /// null.
        /// </summary>
        private List<RelayGroup> _RelayGroups;

        /// <summary>
        /// Leaves Columns, both relay columns and the group list null; sizes and layout come from a
        /// later Create call.
        /// </summary>
        public PanelScheduleInfo()
        {

        }

        /// <summary>
        /// Picks the schedule columns only. The module layout adds Address, VA estimate, VA max and
        /// Phase, while the relay layout uses Poles, Catalog, Voltage, Emergency and Zone. Neither
        /// branch creates columns or groups.
        /// </summary>
        public PanelScheduleInfo(bool moduleBased)
        {
            if (moduleBased)
            {
                Columns = new List<ColumnTypes>
                { ColumnTypes.Address,ColumnTypes.Row,
                    ColumnTypes.Line, ColumnTypes.Feed,
                    ColumnTypes.Load, ColumnTypes.VAEstimate,
                    ColumnTypes.VAMax, ColumnTypes.Phase };
            }
            else
            {
                Columns = new List<ColumnTypes>
                { ColumnTypes.Row,
                    ColumnTypes.Line, ColumnTypes.Feed,
                    ColumnTypes.Poles, ColumnTypes.Catalog,
                    ColumnTypes.Voltage, ColumnTypes.Emergency,
                    ColumnTypes.Load, ColumnTypes.Zone };
            }
        }

        [Browsable(true)]
        [Category("Panel")]
        public string Mounting { get; set; } = "Surface";

        [Browsable(true)]
        [DisplayName("Enclosure Dims")]
        [Category("Panel")]
        public string Enclosure { get; set; } = "";

        [Browsable(true)]
        [Category("Panel")]
        public string Comments { get; set; } = "";

        [Browsable(false)]
        public string Catalog { get; set; } = "";

        [Browsable(true)]
        [Category("Panel")]
        public string Voltage { get; set; } = "120V Normal";

        [Browsable(true)]
        [DisplayName("Supply Circuit")]
        [Category("Panel")]
        public string SupplyCircuit { get; set; } = "";

        [Browsable(true)]
        [Category("Panel")]
        public string Location { get; set; } = "";

        /// <summary>
        /// A two-column panel splits the size by integer division, so size 25 gives two columns of
        /// 12. The left column is numbered 1, 3 … 23 and the right one 2, 4 … 24. A single column
        /// is numbered 1 through size. The group list is not touched.
        /// </summary>
        public void CreateRelayPanel(int size, bool twoColumn, string catalog)
        {
            Catalog = catalog;
            MaxSize = size;
            if (twoColumn)
            {
                Column1 = new RelayColumn(MaxSize / 2, "Left", RelayColumn.NumberType.Odd);
                Column2 = new RelayColumn(MaxSize / 2, "Right", RelayColumn.NumberType.Even);
            }
            else
            {
                Column1 = new RelayColumn(MaxSize, "n/a", RelayColumn.NumberType.Continuous);
            }
        }

        /// <summary>
        /// The empty list switches IsRelayBased to false; Column1 and Column2 are left as they
        /// were.
        /// </summary>
        public void CreateGroupPanel(int size, string catalog)
        {
            Catalog = catalog;
            MaxSize = size;
            _RelayGroups = new List<RelayGroup>();
        }

        [Browsable(false)]
        public int MaxSize { get; set; }

        public RelayColumn Column1 { get; set; }

        public RelayColumn Column2 { get; set; }

        /// <summary>
        /// Each read builds a new array, so changes to the array do not reach the panel; use
        /// AddRelayGroup and RemoveGroup instead.
        /// </summary>
        public RelayGroup[] Groups
        {
            get
            {
                if (_RelayGroups != null)
                {
                    return _RelayGroups.ToArray();
                }
                else
                {
                    return null;
                }
            }
        }

        [Browsable(false)]
        public bool IsRelayBased 
        {
            get
            {
                return _RelayGroups == null;
            }
        }

        public List<ColumnTypes> Columns { get; set; }


        [Browsable(false)]
        public bool HasTwoColumns
        {
            get
            {
                if (Column1 != null && Column2 != null)
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// Covers column rows only, not group rows. A freshly built column counts every row as
        /// spare and none as active, because new rows have Load "SPARE".
        /// </summary>
        [Browsable(false)]
        [Category("Relays")]
        public int ActiveRelays
        {
            get
            {
                int i = 0;
                if (Column1 != null)
                    i = i + Column1.ActiveCount;
                if (Column2 != null)
                    i = i + Column2.ActiveCount;
                return i;
            }
        }

        [Browsable(false)]
        [Category("Relays")]
        public int SpareRelays
        {
            get
            {
                int i = 0;
                if (Column1 != null)
                    i = i + Column1.SpareCount;
                if (Column2 != null)
                    i = i + Column2.SpareCount;
                return i;
            }
        }

        /// <summary>
        /// Counts rows whose Catalog reads "space", not free pole positions. A row can be spare and
        /// space at once, and a fresh column of 12 reports 12 of each.
        /// </summary>
        [Browsable(false)]
        [Category("Relays")]
        public int SpaceAvailable
        {
            get
            {
                int i = 0;
                if (Column1 != null)
                    i = i + Column1.SpaceCount;
                if (Column2 != null)
                    i = i + Column2.SpaceCount;
                return i;
            }
        }

        /// <summary>
        /// Adds the estimated VA of the rows on the given phase from both columns and every group;
        /// rows with zero or negative estimates add nothing. Example: rows of 300 VA on phase 1,
        /// 200 VA on phase 2 and 150 VA on phase 1 give 450 for phase 1.
        /// </summary>
        public int VATotalPhase(int phase)
        {
            int i = 0;
            if (Column1 != null)
                i += Column1.VATotalPhase(phase);
            if (Column2 != null)
                i += Column2.VATotalPhase(phase);

            if (Groups != null)
            {
                foreach (RelayGroup g in Groups)
                {
                    i += g.VATotalPhase(phase);
                }
            }

            return i;
        }

        public bool HasVAValues
        {
            get
            {
                if (Column1 != null && Column1.HasVAValues)
                    return true;
                if (Column2 != null && Column2.HasVAValues)
                    return true;

                if (Groups != null)
                {
                    foreach (var g in Groups)
                        if (g.HasVAValues)
                        {
                            return true;
                        }
                }
                return false;
            }
        }

        /// <summary>
        /// The first group is always created with ID 1, with no check against MaxSize. Later groups
        /// get the highest existing ID plus 1, so removing group 2 from {1,2,3} makes the next ID
        /// 4. Capacity counts each group's Size, not its channels. Example: with MaxSize 3 and
        /// groups 1 and 2 of Size 1, used is 2, so group 3 is added; the next call sees 3 used and
        /// returns null.
        /// </summary>
        public RelayGroup AddRelayGroup(int channels, string catalog)
        {
            RelayGroup g;
            if (Groups == null)
            {
                _RelayGroups = new List<RelayGroup>();
                g = new RelayGroup(1, channels, catalog);
                _RelayGroups.Add(g);
                return g;
            }
            else
            {
                int i = 0; int used = 0;
                foreach (RelayGroup group in Groups)
                {
                    used = used + group.Size;
                    if (group.ID > i)
                        i = group.ID;
                }

                if (used < MaxSize)
                {
                    g = new RelayGroup(i + 1, channels, catalog);
                    _RelayGroups.Add(g);
                    return g;
                }
                else
                    return null;
            }
        }

        public RelayGroup GetRelayGroup(int id)
        {
            if (_RelayGroups != null)
                return _RelayGroups.Where(x => x.ID == id).FirstOrDefault();
            else
                return null;
        }

        /// <summary>
        /// Returns the removed group, or null when no group has that ID or no group list exists.
        /// </summary>
        public RelayGroup RemoveGroup(int id)
        {
            RelayGroup g = GetRelayGroup(id);
            if (g != null)
            {
                _RelayGroups.Remove(g);
                return g;
            }
            else
                return null;
        }

        /// <summary>
        /// MemberwiseClone copies the strings and numbers; the columns, groups and their rows are
        /// then replaced with deep copies. The Columns list is not replaced, so the copy and the
        /// source share it.
        /// </summary>
        public PanelScheduleInfo DeepCopy()
        {
            PanelScheduleInfo psi = (PanelScheduleInfo)this.MemberwiseClone();
            if (this.Column1 != null)
                psi.Column1 = this.Column1.DeepCopy();
            if (this.Column2 != null)
                psi.Column2 = this.Column2.DeepCopy();
            if (this._RelayGroups != null)
            {
                psi._RelayGroups = new List<RelayGroup>();
                foreach (var group in this._RelayGroups)
                {
                    psi._RelayGroups.Add(group.DeepCopy());
                }
            }
            return psi;
        }

        /// <summary>
        /// A new row has Load "SPARE" and Catalog "SPACE", so it counts as both spare and space
        /// until edited.
        /// </summary>
        public class RelayRow
        {
            /// <summary>
            /// Holds the extra rows taken by a 2- or 3-pole row. It stays null until Poles is first
            /// changed, and ReNumber gives these rows the numbers that follow their main row.
            /// </summary>
            public List<RelayRow> PoleRows;

            private RelayRow()
            {
            }

            public RelayRow(int rowNum)
            {
                RowNumber = rowNum;
            }

            /// <summary>
            /// Used for pole rows; RowNumber stays 0 until the column's ReNumber runs.
            /// </summary>
            public RelayRow(string line, string feed)
            {
                Line = line;
                Feed = feed;
            }

            public int RowNumber { get; set; }

            public string Load { get; set; } = "SPARE";

            public string Zone { get; set; } = "";

            public string Line { get; set; } = "";

            public string Feed { get; set; } = "";

            public string Voltage { get; set; } = "";

            public bool Emergency { get; set; }

            public int Phase { get; set; } = 1;

            public string Catalog { get; set; } = "SPACE";

            public string ChannelAddress { get; set; } = "";

            private int poles = 1;

            public int Poles
            {
                get { return poles; }
                // The list is rebuilt only when the value changes. For 2 poles it gets one extra
                // row, for 3 poles two, and for any other value it is left empty. The pole rows
                // take Line and Feed as they are at that moment; later edits to this row do not
                // reach them.
                set
                {
                    if (value != poles)
                    {
                        this.PoleRows = new List<RelayRow>();
                        poles = value;
                        if (poles == 2)
                        {
                            this.PoleRows.Add(new RelayRow(this.Line, this.Feed));
                        }

                        if (poles == 3)
                        {
                            this.PoleRows.Add(new RelayRow(this.Line, this.Feed));
                            this.PoleRows.Add(new RelayRow(this.Line, this.Feed));
                        }
                    }
                }
            }

            public int VAEstimated { get; set; }

            public int VAMax { get; set; }

            /// <summary>
            /// The copy gets its own PoleRows list holding copies of the source's pole rows.
            /// </summary>
            public RelayRow DeepCopy()
            {
                var cpy = (RelayRow)this.MemberwiseClone();
                if (this.PoleRows != null)
                    cpy.PoleRows = this.PoleRows.Select(p => p.DeepCopy()).ToList();
                return cpy;
            }

            /// <summary>
            /// Clears the text fields to empty rather than back to "SPARE" and "SPACE", so a reset
            /// row counts as neither spare nor space and is counted as active. Setting Poles to 1
            /// empties PoleRows only if the row had more than one pole.
            /// </summary>
            public void Reset()
            {
                Load = "";
                Zone = "";
                Line = "";
                Feed = "";
                Voltage = "";
                Catalog = "";
                Emergency = false;
                VAEstimated = 0;
                VAMax = 0;
                ChannelAddress = "";
                Poles = 1;
            }

            /// <summary>
            /// The comparison ignores case, so "Spare" and "SPARE" both count.
            /// </summary>
            public bool IsSpare
            {
                get
                {
                    return this.Load.ToLowerInvariant() == "spare";
                }
            }

            public bool IsSpace
            {
                get
                {
                    return this.Catalog.ToLowerInvariant() == "space";
                }
            }
        }

        public class RelayGroup
        {
            public int ID;

            private RelayGroup() { }

            /// <summary>
            /// Creates one row per channel, numbered from 1. Example: 4 channels give rows 1 to 4,
            /// each spare and space.
            /// </summary>
            public RelayGroup(int id, int channels, string catalog)
            {
                Rows = new List<RelayRow>();
                Channels = channels;
                Catalog = catalog;
                for (int i = 0; i < channels; i++)
                {
                    var row = new RelayRow(i+1);
                    Rows.Add(row);
                }
                this.ID = id;
            }

            [Browsable(true)]
            [Category("Module")]
            public int Channels { get; set; }

            [Browsable(true)]
            [Category("Module")]
            public string Catalog { get; set; }

            /// <summary>
            /// The share of the panel's MaxSize that AddRelayGroup charges for this group. It stays
            /// 1 unless set, whatever the channel count.
            /// </summary>
            [Browsable(false)]
            [Category("Module")]
            public int Size { get; set; } = 1;

            [Browsable(false)]
            [Category("Module")]
            public List<RelayRow> Rows { get; set; }

            [Browsable(true)]
            [Category("Module")]
            public int MaxVA { get; set; }

            /// <summary>
            /// The copy gets its own Rows list holding deep copies, so editing copied rows leaves
            /// the source group unchanged.
            /// </summary>
            public RelayGroup DeepCopy()
            {
                var cpy = (RelayGroup) this.MemberwiseClone();
                cpy.Rows = new List<RelayRow>();
                foreach (var row in this.Rows)
                {
                    cpy.Rows.Add(row.DeepCopy());
                }
                return cpy;
            }

            public int VATotalPhase(int phase)
            {
                int x = 0;
                foreach (RelayRow r in Rows)
                {
                    if (r.VAEstimated > 0 && r.Phase == phase)
                        x += r.VAEstimated;
                }
                return x;
            }

            /// <summary>
            /// Same as VATotalPhase but over all phases; only positive estimates are added.
            /// </summary>
            public int VATotal()
            {
                int x = 0;
                foreach (RelayRow r in Rows)
                {
                    if (r.VAEstimated > 0)
                        x += r.VAEstimated;
                }
                return x;
            }

            [Browsable(false)]
            [Category("Module")]
            public bool HasVAValues
            {
                get
                {
                    foreach (var r in Rows)
                        if (r.VAEstimated > 0)
                        {
                            return true;
                        }
                    return false;
                }
            }
        }


        /// <summary>
        /// One vertical run of relay rows with Odd, Even or Continuous numbering. Its capacity in
        /// poles is Size, and each row takes its Poles count from that capacity.
        /// </summary>
        public class RelayColumn
        {
            public enum NumberType
            {
                Continuous,
                Even,
                Odd
            }

            public int Size { get; set; }

            public string Name { get; set; }

            public NumberType Numbering { get; set; }

            /// <summary>
            /// Holds positions in Rows, not row numbers, and is filled by
            /// AddVoltageBarrierWhereNeeded.
            /// </summary>
            public List<int> VoltageBarriers { get; set; }

            private List<RelayRow> Rows;

            private RelayColumn()
            {
                VoltageBarriers = new List<int>();
            }

            /// <summary>
            /// Numbering starts at 2 for Even and 1 otherwise, and steps by 2 unless it is
            /// Continuous. Example: size 3 gives 2,4,6 for Even, 1,3,5 for Odd and 1,2,3 for
            /// Continuous. The column starts full with size one-pole rows, so AvailableSpace is 0
            /// and Add refuses rows until one is removed.
            /// </summary>
            public RelayColumn(int size, string name, NumberType numbering)
            {
                Size = size;
                Name = name;
                Rows = new List<RelayRow>();
                Numbering = numbering;
                int num = 1;
                if (numbering == NumberType.Even)
                    num = num + 1;
                for (int i = 0; i < size; i++)
                {
                    Rows.Add(new RelayRow(num));
                    num = num + ((Numbering == NumberType.Continuous)? 1 : 2);
                }
                VoltageBarriers = new List<int>();
            }

            /// <summary>
            /// Returns a new array on each read; changes to the array do not change the column.
            /// </summary>
            public RelayRow[] Relays
            {
                get
                {
                    return Rows.ToArray();
                }
            }

            public bool Add(RelayRow r)
            {
                // A row is accepted when its poles fit in the free space. Example: with 2 free, a
                // 2-pole row is accepted.
                if (AvailableSpace >= r.Poles)
                {
                    // The row is appended with its RowNumber unchanged; call ReNumber to number it
                    // in sequence.
                    Rows.Add(r);
                    return true;
                }
                else
                    return false;
            }

            public bool Remove(RelayRow r)
            {
                return Rows.Remove(r);
            }

            /// <summary>
            /// The argument is a position in Rows, not a RowNumber.
            /// </summary>
            public bool Remove(int r)
            {
                if (r < Rows.Count())
                {
                    Rows.RemoveAt(r);
                    return true;
                }
                else
                    return false;
            }

            /// <summary>
            /// Subtracts every row's Poles from Size, so multi-pole rows use more than one place.
            /// Example: Size 6 with rows of 1 and 2 poles leaves 3.
            /// </summary>
            public int AvailableSpace
            {
                get
                {
                    int t = Size;
                    if (Rows != null)
                    {
                        foreach (var r in Rows)
                        {
                            t -= r.Poles;
                        }
                    }
                    return t;
                }
            }

            /// <summary>
            /// Goes over all rows and gives each pole row the next number after its main
            /// row, so the following rows move up. Example: Odd numbering with a 2-pole first row
            /// gives 1, pole 3, then the next row 5.
            /// </summary>
            public void ReNumber()
            {
                int num = 1;
                if (Numbering == NumberType.Even)
                    num = num + 1;
                int inc = (Numbering == NumberType.Continuous) ? 1 : 2;
                for (int i = 0; i < Rows.Count; i++)
                {
                    Rows[i].RowNumber = num;
                    num = num + inc; 
                    if (Rows[i].PoleRows != null)
                    {
                        foreach (var r in Rows[i].PoleRows)
                        {
                            r.RowNumber = num;
                            num = num + inc;
                        }
                    }
                }
            }

            /// <summary>
            /// Rows are deep-copied, but VoltageBarriers comes from MemberwiseClone, so the copy
            /// and the source share that list.
            /// </summary>
            public RelayColumn DeepCopy()
            {
                var col = (RelayColumn)this.MemberwiseClone();
                col.Rows = new List<RelayRow>();
                foreach (var row in this.Rows)
                {
                    col.Rows.Add(row.DeepCopy());
                }
                return col;
            }

            /// <summary>
            /// Rebuilds the list with the position of each row whose Emergency flag differs from
            /// the row before it. Position 0 is never included. Example: normal, normal, emergency,
            /// emergency, normal gives barriers at 2 and 4. Pole rows are not counted in the
            /// positions.
            /// </summary>
            public void AddVoltageBarrierWhereNeeded()
            {
                bool found = false;
                VoltageBarriers.Clear();
                int i = 0;
                foreach (var r in Rows)
                {
                    if (r.Emergency)
                    {
                        if (found)
                        {
                            this.VoltageBarriers.Add(i);
                            found = false;
                        }
                    }
                    else
                    {
                        if (!found && i > 0)
                        {
                            VoltageBarriers.Add(i);
                        }
                        found = true;
                    }
                    i++;
                }
            }

            public int SpareCount
            {
                get
                {
                    int x = 0;
                    foreach (var r in Rows)
                    {
                        if (r.IsSpare )
                            x++;
                    }
                    return x;
                }
            }

            /// <summary>
            /// Every main row is either spare or active, so SpareCount plus ActiveCount equals the
            /// number of rows. Pole rows are not counted.
            /// </summary>
            public int ActiveCount
            {
                get
                {
                    int x = 0;
                    foreach (var r in Rows)
                    {
                        if (!r.IsSpare)
                            x++;
                    }
                    return x;
                }
            }

            public int SpaceCount
            {
                get
                {
                    int x = 0;
                    foreach (var r in Rows)
                    {
                        if (r.IsSpace)
                            x++;
                    }
                    return x;
                }
            }
            
            public int VATotalPhase(int phase)
            {
                int x = 0;
                foreach (var r in Rows)
                {
                    if (r.VAEstimated > 0 && r.Phase == phase)
                        x += r.VAEstimated;
                }
                return x;
            }

            public bool HasVAValues
            {
                get
                {
                    foreach (var r in Rows)
                        if (r.VAEstimated > 0)
                        {
                            return true;
                        }
                    return false;
                }
            }
        }
    }
}
