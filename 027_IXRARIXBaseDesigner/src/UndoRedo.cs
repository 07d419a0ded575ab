using ProtoBuf.Meta;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Threading.Tasks;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner
{
    /// <summary>
    /// This holds one before and after pair of snapshots for a single undo step. It can be written
    /// to disk and read back.
    /// </summary>
    public class UndoRedo
    {
        internal Memento Before;
        internal Memento After;
        BaseDesigner designer;
        public bool BeforeSet { get; private set; }
        public bool AfterSet { get; private set; }

        public UndoRedo(BaseDesigner designer) { this.designer = designer; }
        private UndoRedo() { }

        public Memento GetBefore { get { return Before; } }
        public Memento GetAfter { get { return After; } }

        public Memento CreateUndo(IList<IXRARIX.BaseDesigner.Drawing.Entity> ents, bool entsOnly = false)
        {
            return CreateUndo(this.designer, ents, entsOnly);
        }

        public Memento CreateUndo(BaseDesigner adesigner, IList<IXRARIX.BaseDesigner.Drawing.Entity> ents, bool entsOnly = false)
        {
            // The snapshot comes from the designer that is passed in. A subclass can override
            // CreateMemento, so the memento may be a derived type.
            Before = adesigner.CreateMemento(ents);
            BeforeSet = true;
            return Before;
        }

        public Memento CreateRedo(IList<IXRARIX.BaseDesigner.Drawing.Entity> ents, bool entsOnly = false)
        {
            return CreateRedo(this.designer, ents, entsOnly);
        }

        public Memento CreateRedo(BaseDesigner adesigner, IList<IXRARIX.BaseDesigner.Drawing.Entity> ents, bool entsOnly = false)
        {
            After = adesigner.CreateMemento(ents);
            AfterSet = true;
            return After;
        }

        public void WriteMemento(string filename)
        {
            this.SerializeToFile(filename);
        }

        /// <summary>
        /// Reads undo information from file if it exists, uses the dummy object to serialize with, can then set this
        /// </summary>
        /// <param name="filename"></param>
        public UndoRedo ReadMemento(string filename, ProtoBuf.Meta.RuntimeTypeModel model)
        {
            // ReadAllBytes throws if the file is missing. Any fault in decoding gives null
            // instead.
            return ByteToObject(File.ReadAllBytes(filename), model);
        }

        public ProtoBuf.Meta.RuntimeTypeModel DefineMementoMetaInfo()
        {
            // A fresh model is built on every call. Entity, connection and zone types must be
            // registered before UndoRedo refers to them.
            ProtoBuf.Meta.RuntimeTypeModel model = ProtoBuf.Meta.TypeModel.Create();
            EntityManager.EntityManager.DefineEntityMetaInfo(model, EntityManager.EntityManager.CurrentVersion);
            Connection.DefineConnectionMetaInfo(model, Connection.CurrentVersion);
            ZoneController.DefineZoneManagerMetaInfo(model, Project.ZoneController.CurrentVersion);
            // Before decides how mementos are registered. When Before is null, only the base
            // registration of the other types applies.
            if (Before != null)
            {
                Before.DefineMetaInfo(model);
            }

            // The field numbers 1 and 2 are part of the file format. Renumbering them breaks files
            // that were already saved.
            var metaType = model.Add(typeof(UndoRedo), applyDefaultBehaviour: false);
            metaType.Add(1, "Before");
            metaType.Add(2, "After");
            return model;
        }

        /// <summary>
        /// Used for serializing the undo system into a byte array to store on disk between exits and redo capability of the application, 
        /// Not used to perform the undo / redo strategy
        /// </summary>
        /// <param name="path"></param>
        public void SerializeToFile(string path)
        {
            try
            {
                // The write runs on the calling thread, so this catch sees its exceptions.
                // ToByteArray reads Before and After as they are now.
                System.IO.File.WriteAllBytes(path, ToByteArray());
            }
            catch (Exception e)
            {
                this.designer.UI.HandleError("Undo error", e, "");
            }
        }

        public void RemoveSharedInformation()
        {
            // Before must not be null here. The override may replace either reference.
            Before.TrimUnchangedInfo(ref Before, ref After);
        }

        public byte[] ToByteArray()
        {
            RuntimeTypeModel model = DefineMementoMetaInfo();

            using (MemoryStream mem = new MemoryStream())
            {
                try
                {
                    // A serialization fault is passed on to the caller, so an empty or partial
                    // array is never written as an undo point.
                    model.Serialize(mem, this);
                }
                catch (Exception) { throw; }

                return mem.ToArray();
            }
        }

        public UndoRedo ByteToObject(byte[] arr, RuntimeTypeModel model)
        {
            using (MemoryStream mem = new MemoryStream(arr))
            {
                try
                {
                    // This deserializes into the current instance, which is passed as the value to
                    // fill.
                    return (UndoRedo)model.Deserialize(mem, this, typeof(UndoRedo));
                }
                catch (Exception) { }

                return null;
            }
        }
    }
}
