/*
 * Records entity changes in three dictionaries keyed by Entity.ID, and folds repeated reports for
 * the same ID into one state. AddedEnt, ModifiedEnt and RemovedEnt keep each ID in at most one
 * dictionary. A modification outranks any later add or remove. When ShiftRepeatsToModified is
 * true, an add after a remove, or a remove after an add, becomes a modification; when false, the
 * later report replaces the earlier one. Combine merges another tracker into this one, and the
 * array properties return snapshots of the current state.
 */
using System.Collections.Generic;
using IXRARIX.BaseDesigner.Drawing;
using System.Linq;

namespace IXRARIX.BaseDesigner.EntityManager
{
    /// <summary>
    /// Keeps track of what entities have been added /modified /or removed
    /// </summary>
    public class EntityChanges
    {
        /// <summary>
        /// Defaults to true, and the parameterless constructor keeps that default.
        /// </summary>
        public bool ShiftRepeatsToModified
        {
            get;
            set;
        } = true;
        public EntityChanges()
        {
            added = new Dictionary<int, Entity>();
            modified = new Dictionary<int, Entity>();
            removed = new Dictionary<int, Entity>();
        }

        public EntityChanges(bool shift)
        {
            added = new Dictionary<int, Entity>();
            modified = new Dictionary<int, Entity>();
            removed = new Dictionary<int, Entity>();
            ShiftRepeatsToModified = shift;
        }



        /// <summary>
        /// An ID already in modified stays there unchanged. Example: RemovedEnt(e) then AddedEnt(e)
        /// leaves e only in modified when ShiftRepeatsToModified is true, and only in added when it
        /// is false.
        /// </summary>
        public void AddedEnt(Entity ent)
        {
            if (!modified.ContainsKey(ent.ID))
            {
                if (removed.ContainsKey(ent.ID))
                {
                    if (ShiftRepeatsToModified)
                    {
                        ModifiedEnt(ent);
                    }
                    else
                    {
                        removed.Remove(ent.ID);
                        added[ent.ID] = ent;
                    }
                }
                else
                {
                    added[ent.ID] = ent;
                }
            }
        }

        /// <summary>
        /// Takes precedence over the other states: the entity is stored as modified and dropped
        /// from added and removed, which keeps each ID in a single dictionary.
        /// </summary>
        public void ModifiedEnt(Entity ent)
        {
            modified[ent.ID] = ent;
            if (added.ContainsKey(ent.ID))
            {
                added.Remove(ent.ID);
            }
            if (removed.ContainsKey(ent.ID))
            {
                removed.Remove(ent.ID);
            }
        }

        /// <summary>
        /// An entity that is only in added either becomes a modification or moves to removed,
        /// depending on ShiftRepeatsToModified. An ID already in modified stays modified.
        /// </summary>
        public void RemovedEnt(Entity ent)
        {
            if (added.ContainsKey(ent.ID))
            {
                if (ShiftRepeatsToModified)
                {
                    ModifiedEnt(ent);
                }
                else
                {
                    added.Remove(ent.ID);
                    removed[ent.ID] = ent;
                }

            }
            else if (!modified.ContainsKey(ent.ID))
            {
                removed[ent.ID] = ent;
            }
        }

        /// <summary>
        /// Applies the other tracker's lists in the order added, removed, modified, so its
        /// modifications come last and override any add or remove for the same ID. A null argument
        /// does nothing.
        /// </summary>
        public void Combine(EntityChanges other)
        {
            if (other != null)
            {
                AddedEnts(other.Added);
                RemovedEnts(other.Removed);
                ModifiedEnts(other.Modified);
            }
        }

        public void RemovedEnts(IList<Entity> ents)
        {
            if (ents != null)
            {
                foreach (Entity ent in ents)
                {
                    RemovedEnt(ent);
                }
            }
        }

        public void AddedEnts(IList<Entity> ents)
        {
            if (ents != null)
            {
                foreach (Entity ent in ents)
                {
                    AddedEnt(ent);
                }
            }
        }

        public void ModifiedEnts(IList<Entity> ents)
        {
            if (ents != null)
            {
                foreach (Entity ent in ents)
                {
                    ModifiedEnt(ent);
                }
            }
        }

        /// <summary>
        /// True when any of the three dictionaries holds an entry.
        /// </summary>
        public bool HasChanges
        {
            get
            {
                //is there anything in a list
                return !((added.Count() <= 0) && (modified.Count() <= 0) && (removed.Count() <= 0));
            }
        }




        /// <summary>
        /// Modified entities come first, then added ones. No ID sits in two dictionaries, so no
        /// entity appears twice.
        /// </summary>
        public Entity[] CombinedModifiedAdded
        {
            get
            {
                List<Entity> ents = new List<Entity>();
                ents.AddRange(modified.Values);
                ents.AddRange(added.Values);
                return ents.ToArray();
            }
        }

        public Entity[] CombinedRemovedModified
        {
            get
            {
                List<Entity> ents = new List<Entity>();
                ents.AddRange(modified.Values);
                ents.AddRange(removed.Values);
                return ents.ToArray();
            }

        }

        public Entity[] AllChanges
        {
            get
            {
                List<Entity> ents = new List<Entity>();
                ents.AddRange(modified.Values);
                ents.AddRange(added.Values);
                ents.AddRange(removed.Values);
                return ents.ToArray();
            }
        }

        public Entity[] Removed
        {
            get
            {
                return removed.Values.ToArray();
            }
        }

        public Entity[] Added
        {
            get
            {
                return added.Values.ToArray();
            }
        }

        public Entity[] Modified
        {
            get
            {
                return modified.Values.ToArray();
            }
        }

        /// <summary>
        /// Each holds the latest Entity reported for an ID, and a later report with the same ID
        /// replaces the stored reference.
        /// </summary>
        private Dictionary<int, Entity> added;
        private Dictionary<int, Entity> modified;
        private Dictionary<int, Entity> removed;
    }
}
