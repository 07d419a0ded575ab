using IXRARIX.BaseDesigner.Drawing;
using System;
using System.Collections.Generic;
using System.ComponentModel;


using System.Drawing;
using Point = System.Drawing.Point;
using System.Linq;

using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.Commands
{
    /// <summary>
    /// A command runs as an ordered list of steps; input events go to the current step, and the
    /// command finishes when the steps run out or Execute is called.
    /// </summary>
    public class BaseCommand
    {

        public BaseDesigner designer;
        public bool ChainSelection;
        public enum StatusTypes
        {
            Started,
            inProcess,
            Complete,
            Cancelled,
            None
        }

        public delegate void CommandStatusChangedHandler(object sender, StatusTypes status, string userNotification);

        public event CommandStatusChangedHandler OnCommandStatusChanged;

        /// <summary>
        /// Entities the command acts on; CreatePreviewEntities copies these, so fill this list
        /// before calling it.
        /// </summary>
        public List<Entity> selectedEnties = new List<Entity>();

        /// <summary>
        /// The preview entities for the DesignWindowPanel to be drawn as the user is moving the mouse around
        /// </summary>
        public Entity[] previewEntities;

        /// <summary>
        /// indicates if the user is clicking and dragging the mouse or pressing Shift key
        /// </summary>
        public bool shiftKeyState;

        /// <summary>
        /// indicates if the user is clicking and dragging the mouse or pressing control key
        /// </summary>
        protected bool controlKeyState;

        /// <summary>
        /// indicates if the user is clicking and dragging the mouse
        /// </summary>
        protected bool leftButtonDown;

        /// <summary>
        /// indicates if the user is clicking and dragging the mouse
        /// </summary>
        protected bool rightButtonDown;

        /// <summary>
        /// record the last left button down or right button down position
        /// </summary>
        protected Point lastMouseDownPosition;

        protected int _id;

        protected int _helpID;

        protected string _shortcutKey = "";
        protected Shortcut.KeyboardModifiers _shortCutKeyModifier;

        protected Color previewColor = Color.Red;

        protected bool _canCancel;
        protected bool _canOverride;
        protected bool _viewOnly;
        
        [Browsable(false)]
        public int selectionCount
        {
            get
            {
                if (selectedEnties != null)
                    return selectedEnties.Count();
                return 0;
            }

        }

        private bool _hasUndoSteps;
        [Browsable(false)]
        public bool HasUndoableSteps
        {
            get
            {
                return _hasUndoSteps;
            }
            // Setting true offers an undo for this command by its Name; setting false hands undo
            // state back to the designer's undo controller.
            set
            {
                _hasUndoSteps = value;

                if (_hasUndoSteps)
                {
                    designer.UI.SetUndoUI(true, string.Format("Undo last {0} step",Name), false, "");
                }
                else
                {
                    designer.CommandUndoRedo.RaiseUndoStateChanged();
                }
            }
        }
  
        public virtual void UndoStep()
        {
          
           
        }


        

        protected string _name = "base";
       
       
        protected List<OperationStep> steps;
        protected OperationStep currentStep;
        protected int stepID = 0;

        public CommandButton CommandButton1;
        public CommandButton CommandButton2;
        public CommandButton CommandButton3;
        public CommandButton Cancelbutton;
       

        

        /// <summary>
        /// This constructor leaves designer and Cancelbutton null, while the designer constructor
        /// leaves steps null; a subclass must set up whichever one it skipped before use.
        /// </summary>
        public BaseCommand()
        {
            steps = new List<OperationStep>();
        }

        public BaseCommand(BaseDesigner designer)
        {
            this.designer = designer;
            // The Cancel button uses the Apply action, so CommandButtonClicked runs Execute for
            // it, not Cancel.
            Cancelbutton = new CommandButton("Cancel", "Cancel", "", CommandButton.commandButtonActions.Apply, this);
        }

        public virtual void Start()
        {
            if (currentStep != null)
            {
                currentStep.Begin();
            }
        }

        /// <summary>
        /// Custom actions fall through both branches; a subclass must override this to handle them.
        /// </summary>
        public virtual void CommandButtonClicked(CommandButton button)
        {
            if (button.Action == CommandButton.commandButtonActions.Apply)
            {
                Execute();
            }
            else if (button.Action == CommandButton.commandButtonActions.Cancel)
            {
                Cancel();
            }
        }

        public virtual void Cancel()
        {
            RaiseCommandStatusChanged(StatusTypes.Cancelled, "");
        }


        [Browsable(false)]
        public int ID
        {
            get
            {
                return _id;
            }
        }
        

        [Browsable(false)]
        public string Name
        {
            get
            {
                return _name;
            }
        }
        


        [Browsable(false)]
        public string ShortCutKey
        {
            get
            {
                return _shortcutKey;
            }
            set
            {
                _shortcutKey = value;
            }
        }


        [Browsable(false)]
        public Shortcut.KeyboardModifiers ShortCutKeyModifier
        {
            get
            {
                return _shortCutKeyModifier;
            }
            set
            {
                _shortCutKeyModifier = value;
            }
        }
        


        [Browsable(false)]
        public string FunctionKey { get; set; }


        [Browsable(false)]
        public bool Cancellable
        {
            get
            {
                return _canCancel;
            }
        }

        [Browsable(false)]
        public bool Overrideable
        {
            get
            {
                return _canOverride;
            }
        }

        [Browsable(false)]
        public bool ViewOnly
        {
            get
            {
                return _viewOnly;
            }
        }

        [Browsable(false)]
        public string OptionalParameter { get; set; }

        /// <summary>
        /// deal with the mouse move event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseMove(MouseEventArgs e)
        {
            if(currentStep != null)
            {
                currentStep.HandleMouseMove(e);
                
            }
            // The return value ignores what the step reports, so every handler here always returns
            // false.
            return false;
        }

        /// <summary>
        /// deal with the mouse up event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseUp(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                leftButtonDown = false;
            }
            if (e.Button == MouseButtons.Right)
            {
                rightButtonDown = false;
            }

            if(currentStep != null)
            {
                currentStep.HandleMouseUp(e);
                
            }
            return false;
        }

        /// <summary>
        /// deal with the mouse down event, mostly it is Left Click
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseDown(MouseEventArgs e)
        {

            // A press sets one flag and clears the other, so only the button last pressed counts
            // as down.
            leftButtonDown = (e.Button == MouseButtons.Left);
            rightButtonDown = (e.Button == MouseButtons.Right);
            lastMouseDownPosition = new Point(e.X, e.Y);

            if (currentStep != null)
            {
                currentStep.HandleMouseDown(e);
                
            }
            return false;
        }

        /// <summary>
        /// deal with the mouse click event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseClick(MouseEventArgs e)
        {
            if (currentStep != null)
            {
                currentStep.HandleMouseClick(e);
                
            }
            return false;
        }
        /// <summary>
        /// deal with the mouse double click event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseDblClick(MouseEventArgs e)
        {
            if (currentStep != null)
            {
                currentStep.HandleMouseDblClick(e);
                
            }
            return false;
        }
        /// <summary>
        /// deal with the mouse wheel event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleMouseWheel(MouseEventArgs e)
        {

            if (currentStep != null)
            {
                currentStep.HandleMouseWheel(e);
            }
            return false;
        }

        /// <summary>
        /// deal with the key down event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleKeyDown(KeyEventArgs e)
        {
            shiftKeyState = e.Shift;
            controlKeyState = e.Control;

            // Escape raises Cancelled and is still passed on to the current step afterwards.
            if (e.KeyCode == Keys.Escape)
            {
                Cancel();
            }
            if (currentStep != null)
            {
                currentStep.HandleKeyDown(e);
                
            }
            return false;
        }

        /// <summary>
        /// deal with the key up event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleKeyUp(KeyEventArgs e)
        {
            shiftKeyState = e.Shift;
            controlKeyState = e.Control;
            if (currentStep != null)
            {
                currentStep.HandleKeyUp(e);
                
            }
            return false;
        }

        /// <summary>
        /// deal with the key pressed event
        /// </summary>
        /// <param name="e"></param>
        /// <returns>indicates if this event is handled</returns>
        public virtual bool HandleKeyPress(KeyPressEventArgs e)
        {
            
            if (currentStep != null)
            {
                currentStep.HandleKeyPress(e);
                
            }
            return false;
        }

        /// <summary>
        /// A move counts as a drag only after it leaves a 21x21 pixel box centred on the last
        /// press; from a press at (100,100), (110,100) is not a drag and (111,100) is.
        /// </summary>
        public bool isDragging(Point pt)
        {
            int dragSensitiveness = 10;
            if (pt.X > lastMouseDownPosition.X + dragSensitiveness || pt.X < lastMouseDownPosition.X - dragSensitiveness)
            {
                return true;
            }
            else
            {
                if (pt.Y > lastMouseDownPosition.Y + dragSensitiveness || pt.Y < lastMouseDownPosition.Y - dragSensitiveness)
                {
                    return true;
                }
            }
            return false;
        }


        public void RaiseCommandStatusChanged(StatusTypes status, string userNotification) {
            
            if (OnCommandStatusChanged != null) {
                OnCommandStatusChanged(this, status, userNotification);
            }
        }

        /// <summary>
        /// stepID moves forward before the bounds check, so on the last step it equals steps.Count
        /// and Execute runs; StepCompleted only runs while a step is left.
        /// </summary>
        public void NextOperationStep() {
            stepID++;
            currentStep.complete = true;
            if (stepID > -1 && stepID < steps.Count()) {
                StepCompleted();
                // This bound is checked again because StepCompleted may change steps or stepID.
                if (stepID > -1 && stepID < steps.Count()) {
                    currentStep = steps[stepID];
                    currentStep.Begin();
                } else {

                    Execute();
                    
                    return;
                }

            } else {
                Execute();
            }

        }

        /// <summary>
        /// Subclasses can override this to handle the last step completed
        /// not counting repeating the last step on cancel
        /// </summary>
        protected virtual void StepCompleted() {

        }

        /// <summary>
        /// Moves back stepsBack steps from the current one; with stepID 3 and stepsBack 1, steps 2
        /// up to 3 are marked incomplete and step 2 begins again with msg as its hint. Out of
        /// range, stepID keeps the lowered value but no step changes.
        /// </summary>
        public void RepeatLast(string msg, int stepsBack = 1) {
            int oldID = stepID;
            stepID = stepID - stepsBack;
            int newStep = stepID;
            if (newStep < steps.Count() && newStep >= 0) {

                //reset these steps so things work correctly
                for (int cnt = newStep; cnt < oldID; cnt++) {
                    steps[cnt].complete = false;
                }
                currentStep.complete = true;
                currentStep = steps[newStep];

                currentStep.hint = msg;
                currentStep.Begin();



            }
            
            
        }

        public virtual bool Execute() {
            return false;
        }

        public virtual void DesignerChanged(BaseDesigner currentDesigner)
        {

        }
        /// <summary>
        /// Preview copies are drawn in previewColor so the originals stay unchanged while the user
        /// moves the mouse.
        /// </summary>
        public virtual void CreatePreviewEntities()
        {
            List<Entity> tempPreviews = new List<Entity>();

            for (int i = 0; i < selectedEnties.Count(); i++)
            {

                Entity deepCopy = selectedEnties[i].DeepCopy();
                deepCopy.Color = previewColor;
                tempPreviews.Add(deepCopy);
            }
            List<int> addedBlockIDs = new List<int>();

            // The loop reads Count on every pass, so block definitions added here are also
            // visited; they are not BlockInsert, so the loop still ends.
            for (int i = 0; i < tempPreviews.Count(); i++)
            {
                if (tempPreviews[i] is BlockInsert)
                {
                    BlockInsert bl = (BlockInsert)tempPreviews[i];
                    // Each block definition is added once however many inserts point at it, and an
                    // id whose block is not found is still recorded so it is not looked up again.
                    if (!addedBlockIDs.Contains(bl.BlockID))
                    {
                        Entity blockEnt = designer.designManager.Entities.GetBlock(bl.BlockID);
                        if (blockEnt != null)
                        {
                            tempPreviews.Add(blockEnt);
                        }
                        addedBlockIDs.Add(bl.BlockID);
                    }
                }
            }

            previewEntities = tempPreviews.ToArray();
        }
  

    }
}
