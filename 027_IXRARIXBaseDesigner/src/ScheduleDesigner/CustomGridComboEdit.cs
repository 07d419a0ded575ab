using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
    /// <summary>
    /// Combo editor that clears the cell's EditorType when editing ends, whether it is committed or
    /// cancelled.
    /// </summary>
    public class CustomGridComboEdit : GridComboBoxExEditControl
    {
        /// <summary>
        /// Cancels editing of the current cell and ignores the value that the user has entered. 
        /// </summary>
        /// <returns>true if successful; otherwise false</returns>
        public override bool CancelEdit()
        {
            // The editor type is cleared before the base call, so it is reset whatever the base
            // returns.
            ResetEdit();
            return base.CancelEdit();
        }

        /// <summary>
        /// Completes editing of the current cell and commits the value the user entered to the underlying grid cell.
        /// </summary>
        /// <returns>if successful; otherwise, false if the current cell, the row, or the grid has been configured to not raise the editing event or prevent editing</returns>
        public override bool EndEdit()
        {
            ResetEdit();
            return base.EndEdit();
        }

        /// <summary>
        /// Clears the editor type of the cell being edited.
        /// </summary>
        private void ResetEdit()
        {
            EditorCell.EditorType = null;
        }
    }
}
