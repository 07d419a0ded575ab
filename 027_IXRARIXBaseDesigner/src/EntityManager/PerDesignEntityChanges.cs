/*
 * Keeps one EntityChanges record per designer ID and creates it on the first recorded change for
 * that ID. Each add, remove or modify call, for a single entity or a list, goes to that designer's
 * record. The query methods read arrays back from the record, or return null for a designer that
 * has no record. ShiftEntitiesToModified is passed into each record when it is created.
 */
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.BaseDesigner.EntityManager
{
    using BaseDesigner = IXRARIX.BaseDesigner;
    public class PerDesignEntityChanges
    {
        // multi designer
        private Dictionary<int, EntityChanges> designerChanges;
        
        public PerDesignEntityChanges()
        {
            designerChanges = new Dictionary<int, EntityChanges>();
        }

        public int[] ChangedDesigns
        {
            get
            {
                // ToArray returns a new array, so changes recorded after this call do not alter an
                // array a caller already holds.
                return designerChanges.Keys.ToArray();
            }
        }

        public bool HasMultipleDesigns
        {
            get
            {
                // True once two or more distinct designer IDs have a record; for example, changes
                // recorded for designers 3 and 7 give a key count of 2, so this returns true.
                return designerChanges.Keys.Count > 1;
            }
        }

        /// <summary>
        /// Read only when a designer's EntityChanges is first created, so setting it later leaves
        /// existing records with the value they were built with.
        /// </summary>
        public bool ShiftEntitiesToModified { set; get; } = false;
        
        public void RemovedEnt(int designerID, BaseDesigner.Drawing.Entity ent)
        {
            if (ent != null)
            {
                // The null check comes first, so a null entity creates no record and never adds
                // its designer to ChangedDesigns.
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                designerChanges[designerID].RemovedEnt(ent);
            }
        }

        public void AddedEnt(int designerID, BaseDesigner.Drawing.Entity ent)
        {
            if (ent != null)
            {
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                designerChanges[designerID].AddedEnt(ent);
            }
        }

        public void ModifiedEnt(int designerID, BaseDesigner.Drawing.Entity ent)
        {
            if (ent != null)
            {
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                designerChanges[designerID].ModifiedEnt(ent);
            }
        }

        public void RemovedEnts(int designerID, IList<BaseDesigner.Drawing.Entity> ents)
        {
            if (ents != null)
            {
                // The record is created before the loop, so an empty but non-null list still adds
                // the designer to ChangedDesigns and can make HasMultipleDesigns true.
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                foreach (BaseDesigner.Drawing.Entity e in ents)
                {
                    designerChanges[designerID].RemovedEnt(e);
                }
            }
        }

        public void AddedEnts(int designerID, IList<BaseDesigner.Drawing.Entity> ents)
        {
            if (ents != null)
            {
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                foreach (BaseDesigner.Drawing.Entity e in ents)
                {
                    designerChanges[designerID].AddedEnt(e);
                }
            }
        }

        public void ModifiedEnts(int designerID, IList<BaseDesigner.Drawing.Entity> ents)
        {
            if (ents != null)
            {
                if (!designerChanges.ContainsKey(designerID)) designerChanges.Add(designerID, new EntityChanges(ShiftEntitiesToModified));

                foreach (BaseDesigner.Drawing.Entity e in ents)
                {
                    designerChanges[designerID].ModifiedEnt(e);
                }
            }
        }

        /// <summary>
        /// A designer with no recorded changes gives null rather than an empty array, so callers
        /// must check for null before using the result.
        /// </summary>
        public BaseDesigner.Drawing.Entity[] Removed(int designerID)
        {
            if (designerChanges.ContainsKey(designerID))
                return designerChanges[designerID].Removed;
            else
                return null;
        }

        public BaseDesigner.Drawing.Entity[] Added(int designerID)
        {
            if (designerChanges.ContainsKey(designerID))
                return designerChanges[designerID].Added;
            else
                return null;
        }

        public BaseDesigner.Drawing.Entity[] Modified(int designerID)
        {
            if (designerChanges.ContainsKey(designerID))
                return designerChanges[designerID].Modified;
            else
                return null;
        }

        public BaseDesigner.Drawing.Entity[] AllChanges(int designerID)
        {
            if (designerChanges.ContainsKey(designerID))
            {
                // Results are concatenated in a fixed order: modified first, then added, then
                // removed. The designer has a record here, so the three lookups below take the
                // record branch.
                List<BaseDesigner.Drawing.Entity> found = new List<BaseDesigner.Drawing.Entity>();
                found.AddRange(Modified(designerID));
                found.AddRange(Added(designerID));
                found.AddRange(Removed(designerID));
                return found.ToArray();
            }
            else
                return null;
        }

        public bool HasChanges(int designerID)
        {
            return false;
        }
    }
}
