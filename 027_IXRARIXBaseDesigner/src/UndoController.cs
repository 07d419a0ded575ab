/*
 * Base undo history for the designer: each point is an UndoItem whose object is serialized to its
 * own file and kept in m_Undo, newest last, up to MaxUndoPoints. Every change calls
 * RaiseUndoStateChanged, which notifies listeners, updates the designer's dirty flag and refreshes
 * its UI. Here an undo hands the reloaded object to UndoActionComplete subscribers and discards
 * the item, and redo does nothing; UndoCommandController overrides both to move items between
 * m_Undo and m_Redo.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.BaseDesigner;
using IXRARIX.Common;
namespace IXRARIX.BaseDesigner
{
    public class UndoController
    {
        #region Delegates
        public delegate void UndoStateChangedHandler(bool enableUndo, string undoActionName, bool enableRedo, string redoActionName);
        public event UndoStateChangedHandler UndoStateChanged;
        public delegate void UndoActionCompleteHandler(UndoItem undoItem);
        public event UndoActionCompleteHandler UndoActionComplete;
        #endregion

        #region ClassVariables
        protected BaseDesigner designer;
        #endregion

        #region Properties
        protected int MaxUndoPoints = 50;
        protected List<UndoItem> m_Undo = new List<UndoItem>();
        protected List<UndoItem> m_Redo = new List<UndoItem>();
        /// <summary>
        /// Three points, the newest with reason "Move", give "Undo up to 3 items, next up: Move";
        /// an empty reason leaves off the second part.
        /// </summary>
        public string UndoText
        {
            get
            {
                if (m_Undo.Count == 0) return "";
                String sReason = "";
                UndoItem aItem = GetUndoItem(m_Undo.Count-1);
                if (aItem != null) sReason = aItem.ChangeReason;
                String sText = "";
                if (string.IsNullOrEmpty(sReason))
                    sText = string.Format("Undo up to {0} items", m_Undo.Count);
                else
                    sText = string.Format("Undo up to {0} items, next up: {1}", m_Undo.Count, sReason);
                return sText;
            }
        }
        public string RedoText
        {
            get
            {
                if (m_Redo.Count == 0) return "";
                string sReason = "";
                UndoItem aItem = GetRedoItem(m_Redo.Count - 1);
                if (aItem != null) sReason = aItem.ChangeReason;
                string sText = "";
                if (String.IsNullOrEmpty(sReason))
                    sText = string.Format("Redo up to {0} items", m_Redo.Count);
                else
                    sText = string.Format("Redo up to {0} items, next up: {1}", m_Redo.Count, sReason);
                return sText;
            }
        }

        public bool CanUndo { get { return (m_Undo.Count > 0); } }
        public bool CanRedo { get { return (m_Redo.Count > 0); } }
        #endregion

        #region Variables
        protected Random rndClass = new Random();
        #endregion

        #region Constructors

        /// <summary>
        /// The maxUndoPoints argument replaces the default of 50.
        /// </summary>
        public UndoController(BaseDesigner Designer, Int32 MaxUndoPoints)
        {
            designer = Designer;
            this.MaxUndoPoints = MaxUndoPoints;
        }
        #endregion

        #region Methods
        protected virtual void FireUndoActionComplete(UndoItem undoItem)
        {
            if (UndoActionComplete != null)
                UndoActionComplete(undoItem);
            designer.UI.SetUndoUI(CanUndo, UndoText, CanRedo, RedoText);
        }

        /// <summary>
        /// Subscribers to UndoActionComplete do the actual restore. The item is removed only when
        /// deserialization returns a non-null object, and it is never added to the redo list.
        /// </summary>
        public virtual void ApplyUndo()
        {
            if (m_Undo.Count == 0) return;
            UndoItem undoItem = GetUndoItem(m_Undo.Count - 1);
            try
            {
                undoItem.DeSerializeFromFile();
                if (undoItem.SerializedClass != null)
                {
                    if (UndoActionComplete != null)
                        UndoActionComplete(undoItem);
                    m_Undo.Remove(undoItem);
                    RaiseUndoStateChanged();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        public virtual void ApplyRedo()
        {
        }

        public virtual void CommitUndoPoint(string WhatIsChanging, object aClass) //feed it an undo point
        {
            UndoItem undoItem = new UndoItem();
            undoItem.ID = rndClass.Next(10000, 199999);
            // The name combines DesignerDataPath, the full type name of aClass and the random ID,
            // so each point gets its own file.
            undoItem.Filename = string.Format("{0}undo_{1}_{2}.zip", designer.DesignerDataPath, aClass.GetType().ToString(), undoItem.ID);
            undoItem.ChangeReason = WhatIsChanging;
            undoItem.SerializedClass = aClass;
            undoItem.SerializeToFile();
            if (undoItem != null)
            {
                undoItem.ChangeReason = WhatIsChanging;
                m_Undo.Add(undoItem);
                ClearOldPoints();
                RaiseUndoStateChanged();
            }
        }

        /// <summary>
        /// Only the undo list is trimmed; with a limit of 50 and 51 points, the entry at index 0,
        /// the oldest, is removed.
        /// </summary>
        protected void ClearOldPoints()
        {
            while (m_Undo.Count > MaxUndoPoints) // cull from front.
            {
                m_Undo.RemoveAt(0);
            }
        }

        /// <summary>
        /// Walks the list to the given index and returns null when the index is out of range; the
        /// text properties check the count first.
        /// </summary>
        protected UndoItem GetUndoItem(Int32 index)
        {
            int count = 0;
            foreach (UndoItem u in m_Undo)
            {
                if (count == index) return u;
                count++;
            }
            return null;
        }

        public void RaiseUndoStateChanged()
        {
            if (UndoStateChanged != null)
                UndoStateChanged(CanUndo, UndoText, CanRedo, RedoText);
            // The designer counts as modified whenever undo history exists, so undoing every point
            // marks it clean again.
            designer.IsDirty = CanUndo;
            designer.UI.SetUndoUI(CanUndo, UndoText, CanRedo, RedoText);
        }
        protected UndoItem GetRedoItem(Int32 index)
        {
            Int32 count = 0;
            foreach (UndoItem u in m_Redo)
            {
                if (count == index) return u;
                count++;
            }
            return null;
        }
        #endregion
    }

    /// <summary>
    /// One undo point: SerializeToFile writes SerializedClass to Filename through FileIO, and
    /// DeSerializeFromFile reloads it from there.
    /// </summary>
    public class UndoItem
    {
        public Int32 ID { get; set; }
        public String ChangeReason { get; set; }
        public String Filename { get; set; }
        public Object SerializedClass { get; set; }
        public String UndoString { get; set; }

        public virtual void SerializeToFile()
        {
            FileIO.SerialObjectToFile(Filename, SerializedClass);
        }

        public virtual void DeSerializeFromFile()
        {
            SerializedClass = FileIO.DeserializeObjectFromFile(Filename);
        }
    }
}
