using System.Reflection;
using System.Linq;
using System;
using System.Collections.Generic;
using IXRARIX.Project;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Common;


namespace IXRARIX.BaseDesigner.EntityManager
{
    public class RoomManager
    {
        private EntityManager EntMgr;
        //keys are the Room entities and the values are the Text entities drawn inside them
        private Dictionary<Room, Text> Lookup = new Dictionary<Room, Text>();

        public RoomManager(EntityManager entmgr)
        {
            EntMgr = entmgr;
        }

        private RoomManager() { }

        //determines if the room labels are shown
        public bool ShowRoomNames { get; set; }

        public void SetEntityManager(EntityManager entmgr)
        {
            EntMgr = entmgr;
            RebuildLookup();   
        }

        private void RebuildLookup()
        {
            Dictionary<Room, Text> newLookup = new Dictionary<Room, Text>();
            // Rooms and labels are matched to the new entity manager by id. A pair drops out if
            // either id is no longer found there.
            foreach (Room r in Lookup.Keys) //these are the old room entities
            {
                Room newRoom = (Room)EntMgr.GetEntity(r.ID);
                Text newText = (Text)EntMgr.GetEntity(Lookup[r].ID);
                // Both entities must resolve, or a label would stay linked to a room it can no
                // longer draw in.
                if (newRoom != null && newText != null) //the id numbers match otherwise
                {
                    newLookup.Add(newRoom, newText);    
                }

            }

            Lookup.Clear();
            Lookup = newLookup;
        }

        /// <summary>
        /// Connect any room entities modified with their Text labels, and update their colors. This will synchronize any changes made to the
        /// room labels. If ShowRoomNames is false, all room labels are simply hidden. 
        /// </summary>
        /// <param name="modified"></param>
        /// <returns></returns>
        public EntityChanges SyncLabels(IList<Entity> modified = null)
        {
            //connect any room entities modified with their Text labels
            List<Text> modify = new List<Text>();
            if(modified != null)
            {
                foreach (Entity ent in modified)
                {
                    // Only text that is already a room label is collected; other text in the list
                    // is ignored.
                    if (ent is Text && Lookup.Values.Contains(ent))
                    {
                        modify.Add(ent as Text); 
                    }
                }
            }

            EntityChanges changes = new EntityChanges();
            //don't let changing room visibility keep modified room label changes
            changes.ShiftRepeatsToModified = false;

            if (ShowRoomNames)
            {
                //ensure all room labels are visible
                changes.ModifiedEnts(EntMgr.SetVisibilityState(Lookup.Values.ToArray(), true));

                Dictionary<int, Room> rooms = EntMgr.GetRoomDictionary();
                List<Room> remove = new List<Room>(); //rooms with no entity found
                foreach (Room key in Lookup.Keys)
                {
                    if (rooms.ContainsKey(key.ID)) //if not, the room no longer exists
                    {
                        if (EntMgr.GetEntity(Lookup[key].ID) != null) //also check this for safety
                        {
                            if (rooms[key.ID].Color != Lookup[key].Color)
                            {
                                Lookup[key].Color = rooms[key.ID].Color;
                                changes.ModifiedEnt(Lookup[key]);
                            }
                            if (rooms[key.ID].Label != Lookup[key].Content)
                            {
                                //this means the result that should finally be applied here is a change to 
                                //room.Label and not text.Content
                                if (modified != null && modified.Contains(Lookup[key]))
                                {
                                    rooms[key.ID].Label = Lookup[key].Content;
                                    changes.ModifiedEnt(key);
                                }
                                else
                                {
                                    Lookup[key].Content = key.Label;
                                    changes.ModifiedEnt(Lookup[key]);
                                }
                            }

                            //ensure the text is still placed in the room
                            if (!GeometryUtilities.IsPointInPolygon(key.Vertices, Lookup[key].Basepoint))
                            {
                                // A label that has left its room's outline is moved back to the
                                // room bounds basepoint, which puts it back inside for ordinary
                                // room shapes.
                                Lookup[key].Basepoint = key.GetBounds().Basepoint;
                            }
                        }
                    }
                    else
                    {
                        // Labels of rooms that no longer exist are deleted. The keys are gathered
                        // and removed after the loop, because changing the dictionary during the
                        // loop would throw.
                        changes.RemovedEnt(Lookup[key]);
                        EntMgr.RemoveEntity(Lookup[key].ID);
                        remove.Add(key);
                    }
                }

                foreach (Room key in remove)
                {
                    Lookup.Remove(key);
                }

                foreach (Room r in rooms.Values)
                {
                    // Any room without a label gets a new centred one, so each room shown has
                    // exactly one label.
                    if (!Lookup.ContainsKey(r))
                    {
                        Vector3 bp = r.GetBounds().Basepoint;
                        Text t = EntMgr.CreateText(bp, r.Label, r.Color, EntMgr.ProductLabelHeight, Text.HAlign.Center, Text.VAlign.Center);
                        t.Layer = r.Layer;
                        t.HasWipeout = true;
                        Lookup.Add(r, t);
                        changes.AddedEnt(t);
                    }
                }
            }
            else
            {
                //ensure all room labels are hidden
                changes.RemovedEnts(EntMgr.SetVisibilityState(Lookup.Values.ToArray(), false));
            }

            return changes;
        }

        public EntityChanges MoveSync(IList<Entity> moved, Vector3 distance)
        {
            EntityChanges changes = new EntityChanges();

            foreach (Entity ent in moved)
            {
                if (ent is Room && Lookup.ContainsKey(ent as Room))
                {
                    Text room = Lookup[ent as Room];
                    // If the label was itself in the selection it has already been transformed, so
                    // moving it here would apply the change twice.
                    if (!moved.Contains(room))
                    {
                        room.Move(distance);
                        changes.ModifiedEnt(room);
                    }
                }
            }

            return changes;
        }

        public EntityChanges RotateSync(IList<Entity> rotated, Vector3 basepoint, double angle)
        {
            EntityChanges changes = new EntityChanges();

            foreach (Entity ent in rotated)
            {
                if (ent is Room && Lookup.ContainsKey(ent as Room))
                {
                    Text room = Lookup[ent as Room];
                    if (!rotated.Contains(room))
                    {
                        // The label basepoint is rotated around the same basepoint and angle as
                        // the room, then the label is moved by the difference. Its text
                        // orientation does not change.
                        Point p = new Point(room.Basepoint, -1); //Point class does have a rotate method
                        p.Rotate(basepoint, angle);
                        room.Move(p.Location - room.Basepoint);
                        changes.ModifiedEnt(room);
                    }
                }
            }

            return changes;
        }

        public EntityChanges ScaleSync(IList<Entity> scaled, Vector3 basepoint, double xScale, double yScale)
        {
            EntityChanges changes = new EntityChanges();

            foreach (Entity ent in scaled)
            {
                if (ent is Room && Lookup.ContainsKey(ent as Room))
                {
                    Text room = Lookup[ent as Room];
                    if (!scaled.Contains(room))
                    {
                        // Only the label's position follows the scale; the label is moved, never
                        // resized.
                        Point p = new Point(room.Basepoint, -1); //Point class does have a scale method
                        p.Scale(basepoint, xScale, yScale);
                        room.Move(p.Location - room.Basepoint);
                        changes.ModifiedEnt(room);
                    }
                }
            }

            return changes;
        }

        //because users are guaranteed to have room labels when they copy or array rooms anyway,
        //we don't have to deal with the happens before syncs with this, just the happens after syncs 
        //CopySync and ArraySync

        public EntityChanges CopySync(Dictionary<Entity, Entity> copied)
        {
            //connect all rooms with labels 
            EntityChanges changes = new EntityChanges();
            foreach(Entity key in copied.Keys)
            {
                if(key is Room && Lookup.ContainsKey(key as Room))
                {
                    Room original = key as Room;

                    //get the place where the text was with respect to its room
                    Vector3 bdiff = Lookup[original].Basepoint - original.Vertices[0];

                    //copy the text and add it to the dictionary
                    Room copyRoom = copied[key] as Room;

                    Vector3 bp = copyRoom.Vertices[0] + bdiff;
                    Text t = EntMgr.CreateText(bp, copyRoom.Label, copyRoom.Color, EntMgr.ProductLabelHeight, Text.HAlign.Center, Text.VAlign.Center);
                    t.Layer = copyRoom.Layer;
                    t.HasWipeout = true;
                    // Copied labels follow the current show setting instead of the original
                    // label's visibility.
                    t.Visible = ShowRoomNames;
                    Lookup.Add(copyRoom, t);
                    changes.AddedEnt(t);
                }
            }

            return changes;
        }

        public EntityChanges ArraySync(IList<Entity> source, IList<Entity> created)
        {
            EntityChanges changes = new EntityChanges();
            IEnumerable<Entity> sourceRooms = source.Where(x => x is Room);
            IEnumerable<Entity> createdRooms = created.Where(x => x is Room);

            // Where never returns null, so this check never stops the loop; empty lists just
            // produce no changes.
            if (sourceRooms != null && createdRooms != null)
            {
                foreach(Entity ent in sourceRooms)
                {
                    if (ent is Room && Lookup.ContainsKey(ent as Room))
                    {
                        Room original = ent as Room;
                        Vector3 bdiff = Lookup[original].Basepoint - original.Vertices[0];
                        //copy the labels
                        foreach (Entity e in createdRooms)
                        {
                            Room copyRoom = e as Room;
                            // Copies are matched to a source room only by equal label. A copy
                            // that already has a label is skipped, so sources that share a label
                            // add it only once.
                            if (copyRoom.Label == original.Label && !Lookup.ContainsKey(copyRoom))
                            {
                                Vector3 bp = copyRoom.Vertices[0] + bdiff;
                                Text t = EntMgr.CreateText(bp, copyRoom.Label, copyRoom.Color, EntMgr.ProductLabelHeight, Text.HAlign.Center, Text.VAlign.Center);
                                t.Layer = copyRoom.Layer;
                                t.HasWipeout = true;
                                t.Visible = ShowRoomNames;
                                Lookup.Add(copyRoom, t);
                                changes.AddedEnt(t);
                            }
                        }
                    }
                }   
            }

            return changes;
        }

        public RoomManager DeepCopy()
        {
            //recreate the dictionary
            RoomManager copy = new RoomManager(EntMgr);
            copy.ShowRoomNames = ShowRoomNames;
            foreach(Room key in Lookup.Keys)
            {
                // Rooms and texts are deep copied, so the copy's keys are new objects and no
                // longer reach the original's entities by reference.
                copy.Lookup.Add((Room)key.DeepCopy(), (Text)Lookup[key].DeepCopy());
            }
            return copy;
        } 

        public Entity[] AreRoomLabels(IList<Entity> copied)
        {
            List<Entity> rooms = new List<Entity>();
            foreach(Entity ent in copied)
            {
                if(ent is Text)
                {
                    Text t = ent as Text;
                    // Returns the room label texts found in the list, not the rooms.
                    if (Lookup.ContainsValue(t))
                    {
                        rooms.Add(t);
                    }
                }
            }

            return rooms.ToArray();
        }
    }
}
