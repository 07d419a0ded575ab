using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using ProtoBuf;
using ProtoBuf.Meta;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace IXRARIX.BaseDesigner
{
    /// <summary>
    /// the memento pattern saved the state\condition of an object at a given time
    /// </summary>
    public class Memento
    {
        /// <summary>
        /// Array of saved entities
        /// </summary>
        public IXRARIX.BaseDesigner.Drawing.Entity[] Ents;

        /// <summary>
        /// Filled only through AdditionalDesignUndo, keyed by designer ID. It is not registered in
        /// DefineMetaInfo, so it is never written to disk.
        /// </summary>
        public Dictionary<int, IList<IXRARIX.BaseDesigner.Drawing.Entity>> OtherDesignUndo;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="ents">entities to save</param>
        public Memento(IList<IXRARIX.BaseDesigner.Drawing.Entity> ents, BaseDesigner designer, bool entsOnly = false)
        {
            // With null input Ents stays null. The designer and entsOnly arguments are ignored
            // here and are left for subclasses.
            if (ents != null)
            {
                Ents = new IXRARIX.BaseDesigner.Drawing.Entity[ents.Count];                
                // Each slot is written by exactly one iteration, so the parallel copy needs no
                // lock. Every entity must support DeepCopy from several threads at once.
                Parallel.For(0, ents.Count, i =>
                {
                    Ents[i] = ents[i].DeepCopy();
                });
            }
        }
        /// <summary>
        /// This parameterless constructor lets protobuf-net build an instance when it reads a
        /// memento back.
        /// </summary>
        protected Memento() { }

        public void AdditionalDesignUndo(int designerID, IList<Entity> undo)
        {
            if (OtherDesignUndo == null)
                OtherDesignUndo = new Dictionary<int, IList<Entity>>();

            // If the same designer ID is added twice, the later list replaces the earlier one.
            OtherDesignUndo[designerID] = undo;
        }

        public virtual ProtoBuf.Meta.RuntimeTypeModel DefineMetaInfo(ProtoBuf.Meta.RuntimeTypeModel model)
        {
            // The check keeps a model that is reused from throwing when the type is added a second
            // time.
            if (!model.IsDefined(typeof(Memento)))
            {
                ProtoBuf.Meta.MetaType att = model.Add(typeof(Memento), false);
                att.Add(1, "Ents");
            }
            
            return model;
        }

        /// <summary>
        /// When stored in the undo system, some data like the unchanging 
        /// information regarding the item can just be trimmed out
        /// </summary>
        public virtual void TrimUnchangedInfo(ref Memento before, ref Memento after)
        {

        }

        /// <summary>
        /// This calls the C runtime's memcmp, so a large array is compared in one native call.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("msvcrt.dll", EntryPoint = "memcmp", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
        private static extern int memcmp(byte[] b1, byte[] b2, long count);

        /// <param name="b1">before</param>
        /// <param name="b2">after</param>
        /// <returns>true equal, false different</returns>
        public static bool ByteArrayCompare(byte[] b1, byte[] b2)
        {
            // Two nulls count as different, and so does a null against an empty array.
            return (b1 != null && b2 != null) && b1.Length == b2.Length && memcmp(b1, b2, b1.Length) == 0;
        }
    }
}
