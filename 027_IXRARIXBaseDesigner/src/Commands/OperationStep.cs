using IXRARIX.BaseDesigner.Drawing;

using System.Windows.Forms;
using System.Windows;



namespace IXRARIX.BaseDesigner.Commands
{
    /// <summary>
    /// Base class for BaseCommand steps
    /// This allows a BaseCommand's execution flow to be split into smaller pieces that can then 
    /// react directly to UI events
    /// Steps may or may not require user interaction and therefore will or will not have UI events
    /// Steps may also require special cursors which is the reason for multiple UI events here
    /// </summary>
    public class OperationStep
    {
        /// <summary>
        /// Applied to the designer each time the step begins.
        /// </summary>
        public Cursor CursorIcon { get; set; }
        string name;
        public string hint;
        public bool complete;
        /// <summary>
        /// Never set here, so unless a subclass assigns it Begin reports Started, the first enum
        /// value.
        /// </summary>
        protected BaseCommand.StatusTypes status;
        protected BaseCommand command;

        public OperationStep(string name, string hint, BaseCommand command)
        {
            this.name = name;

            this.hint = hint;
            this.command = command;

            CursorIcon = Cursors.Arrow; // set the default cursor for this step to Arrow

        }

        public virtual bool HandleMouseMove(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleMouseUp(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleMouseDown(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleMouseClick(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleMouseDblClick(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleMouseWheel(MouseEventArgs e)
        {
            return false;
        }

        public virtual bool HandleKeyDown(KeyEventArgs e)
        {
            return false;
        }

        public virtual bool HandleKeyUp(KeyEventArgs e)
        {
            return false;
        }

        public virtual bool HandleKeyPress(KeyPressEventArgs e)
        {
            return false;
        }


        /// <summary>
        /// Clears complete so a step that RepeatLast returns to can run again, then shows the hint
        /// through the command's status event.
        /// </summary>
        public virtual void Begin()
        {

            complete = false;
            SetCursor();
            command.RaiseCommandStatusChanged(status, hint);
            
        }

        public virtual void SetCursor()
        {
            command.designer.Cursor = CursorIcon;
        }




    }





}
