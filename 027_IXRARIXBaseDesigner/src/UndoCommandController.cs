/*
 * Keeps undo history as UndoRedo mementos, one per file, and restores them through the designer's
 * ApplyMemento in both directions. A commit writes the memento to disk and empties the redo list.
 * Undo and redo each reload the newest item of one list, apply it, move it to the other list and
 * drop the loaded data again, so only file names and type models stay in memory.
 */
using System;
using System.Collections.Generic;
using ProtoBuf;
using ProtoBuf.Meta;

namespace IXRARIX.BaseDesigner
{
    public class UndoCommandController : UndoController
    {
        #region Constructors
        public UndoCommandController(BaseDesigner designer, Int32 maxUndoPoints)
            : base(designer, maxUndoPoints)
        {
            this.designer = designer;
        }
        #endregion

        #region Methods
        public void CommitUndoPoint(string WhatIsChanging, UndoRedo memento)
        {
            UndoCommandItem undoItem = new UndoCommandItem();
            // Random.Next excludes its upper bound, so IDs run from 10000 to 199998; the ID
            // becomes part of the file name under DesignerDataPath.
            undoItem.ID = rndClass.Next(10000, 199999);
            undoItem.Filename = string.Format("{0}undo_{1}_{2}.zip", designer.DesignerDataPath, "memento", undoItem.ID);
            undoItem.ChangeReason = WhatIsChanging;
            undoItem.data = memento;
            // The type model is captured before shared information is removed and before
            // SerializeToFile clears data, because DeSerializeFromFile needs it to read the file.
            undoItem.model = memento.DefineMementoMetaInfo();
            memento.RemoveSharedInformation(); // added to conserve space
            undoItem.SerializeToFile();
            if (undoItem != null)
            {
                m_Undo.Add(undoItem);
                // A new change makes anything previously undone unreachable, so the redo list is
                // emptied.
                m_Redo.Clear();
                ClearOldPoints();
                RaiseUndoStateChanged();
            }
        }
        #endregion

        #region Overrides
        public override void ApplyRedo()
        {
            if (m_Redo.Count == 0) return;
            // The newest redo item is the one undone most recently. If it reads back as null, it
            // stays in the redo list and no events fire.
            UndoCommandItem undoItem = (UndoCommandItem)GetRedoItem(m_Redo.Count - 1);
            try
            {
                undoItem.DeSerializeFromFile();
                if (undoItem.data != null)
                {
                    designer.ApplyMemento(undoItem.data.After, undoItem.data.Before); // reverse before and after
                    FireUndoActionComplete(undoItem);
                    m_Redo.Remove(undoItem);
                    m_Undo.Add(undoItem);
                    undoItem.data = null;
                    RaiseUndoStateChanged();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        public override void ApplyUndo()
        {
            if (m_Undo.Count == 0) return;
            UndoCommandItem undoItem = (UndoCommandItem)GetUndoItem(m_Undo.Count - 1);
            try
            {
                undoItem.DeSerializeFromFile();
                if (undoItem.data != null)
                {
                    designer.ApplyMemento(undoItem.data.Before, undoItem.data.After); // on undo type they are already reversed
                    FireUndoActionComplete(undoItem);
                    m_Undo.Remove(undoItem);
                    m_Redo.Add(undoItem);
                    undoItem.data = null;
                    RaiseUndoStateChanged();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }
        #endregion
    }

    internal class UndoCommandItem : UndoItem
    {
        #region Properities

        public UndoRedo data { get; set; }
        public RuntimeTypeModel model { get; set; }
        #endregion


        #region Methods
        public override void SerializeToFile()
        {
            data.SerializeToFile(Filename);
            data = null;
        }

        public override void DeSerializeFromFile()
        {
            // The empty instance exists only so that ReadMemento can be called; its return value
            // replaces it.
            data = new UndoRedo(null); 
            data = data.ReadMemento(Filename, model);
        }
        #endregion
    }
}
