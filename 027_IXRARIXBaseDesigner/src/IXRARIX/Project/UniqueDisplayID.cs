/*
 * Assigns sequential display numbers, starting at 1, to product inserts keyed by drawing ID and
 * insert ID. It keeps them in a nested lookup so that repeated requests return the same number.
 * The first GetID call switches LastID from its negative marker to 1 and walks every layout
 * designer's products, so the whole project is numbered before the requested pair. ResetNumbering
 * clears the lookup and renumbers the same way. A protobuf-net model can be set up to serialize
 * the lookup and LastID, but not the project.
 */
using System.Collections.Generic;
using ProtoBuf;
using ProtoBuf.Meta;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.Project
{
    public class UniqueDisplayID
    {
        public static int CurrentVersion = 1;

        /// <summary>
        /// -1 means numbering has not started. After that it holds the next number to hand out.
        /// </summary>
        private int LastID { get; set; } = -1;
        /// <summary>
        /// Maps drawing ID to a map from insert ID to display number.
        /// </summary>
        Dictionary<int, Dictionary<int,int>> DisplayIDLookup;

        public UniqueDisplayID(Project project)
        {
            this.project = project;
            DisplayIDLookup = new Dictionary<int, Dictionary<int, int>>();
        }

        public UniqueDisplayID()
        {
            DisplayIDLookup = new Dictionary<int, Dictionary<int, int>>();
        }

        /// <summary>
        /// Returns -1, storing nothing, when either ID is zero or negative. Example: on a fresh
        /// instance whose designer 2 lists inserts 5 then 9, GetID(2, 9) numbers 5 as 1 and 9 as 2,
        /// then returns 2.
        /// </summary>
        public int GetID(int drawingID, int insertID)
        {

            if(LastID < 0)
            {
                // Set before GenerateIDs so that the GetID calls it makes skip this branch.
                LastID = 1;
                GenerateIDs();
            }

            if (drawingID > 0 && insertID > 0)
            {
                if (DisplayIDLookup.ContainsKey(drawingID) && DisplayIDLookup[drawingID].ContainsKey(insertID))
                    return DisplayIDLookup[drawingID][insertID];
                else
                    return CreateDisplayID(drawingID, insertID);
            }

            return -1;
        }


        /// <summary>
        /// Making LastID negative lets the first GetID call inside GenerateIDs restart numbering at
        /// 1.
        /// </summary>
        public void ResetNumbering()
        {
            DisplayIDLookup.Clear();
            LastID = -1;
            GenerateIDs();
        }

        public string GetIDString(int drawingID, int insertID)
        {
            return string.Format("ID# {0}", GetID(drawingID, insertID));
        }

        private int CreateDisplayID(int drawingID, int insertID)
        {
            int ID = GetNextID();
            if (!DisplayIDLookup.ContainsKey(drawingID))
            {
                DisplayIDLookup[drawingID] = new Dictionary<int, int>();
            }

            DisplayIDLookup[drawingID][insertID] = ID;


            return ID;
        }

        private int GetNextID()
        {
            // Post-increment returns the current value and then advances it, so the first number
            // issued is 1.
            return LastID++;
        }

        //based on the current values in the lookup, retunr the id that is the highest number
        private int MaxIDInUse()
        {
            // Starting at -1 makes an empty lookup return -1.
            int maxId = -1;

            if (DisplayIDLookup != null)
            {
                foreach (int drawingKey in DisplayIDLookup.Keys)
                {
                    foreach (int instanceKey in DisplayIDLookup[drawingKey].Keys)
                    {
                        if (DisplayIDLookup[drawingKey][instanceKey] > maxId)
                            maxId = DisplayIDLookup[drawingKey][instanceKey];
                    }
                }
            }

            LastID = maxId;

            return maxId;
        }

        public void GenerateIDsIfNeeded()
        {
            if (DisplayIDLookup == null || DisplayIDLookup.Count == 0)
                GenerateIDs();
        }

        private void GenerateIDs()
        {
            // Without a project nothing is pre-numbered, and numbers are created only as GetID
            // asks for them.
            if (project != null)
            {
                foreach (IXRARIX.BaseDesigner.BaseDesigner des in project.GetLayoutDesigners())
                {
                    foreach (ProductInsert insert in des.EntManager.Products)
                    {
                        int id = GetID(des.DesignerID, insert.ID);
                    }
                }
            }
        }




        #region Serialization
        public Project project { get; set; }



        #region version 1


        public static RuntimeTypeModel DefineUniqueDisplayIDMetaInfo(RuntimeTypeModel model, int version)
        {
            // A null model falls back to the shared default model.
            if(model == null)
                model = RuntimeTypeModel.Default;

            // Start defining meta information versions
            model = MetaInfoVersion1(model);

            return model;
        }

        /// <summary>
        /// Registering with default behavior off means only the members added below are serialized.
        /// </summary>
        public static RuntimeTypeModel MetaInfoVersion1(RuntimeTypeModel model)
        {

            // Don't let the meta information be defined twice
            if (!model.IsDefined(typeof(UniqueDisplayID)))
            {
                //Add meta information to UniqueDisplayID
                MetaType typeUniqueDisplayID = model.Add(typeof(UniqueDisplayID), false);

                //add all fields
                typeUniqueDisplayID.Add(1, "DisplayIDLookup");
                // Members are mapped by name, which includes these private ones. Because project
                // is not mapped, a deserialized instance has no project until one is assigned.
                typeUniqueDisplayID.Add(2, "LastID");

            }

            return model;
        }
        #endregion

        #endregion
    }
}
