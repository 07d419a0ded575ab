using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Linq;
using System.Drawing;
using System.Drawing.Imaging;
using IXRARIX.Common.Windows;
using IXRARIX.BaseDesigner.Print;
using IXRARIX.BaseDesigner.SidePanels;
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.DesignerClasses;
using IXRARIX.Common;

namespace IXRARIX.BaseDesigner
{
    /// <summary>
    /// Base form for all designers. It sends input to the active command and owns undo, entity and
    /// folder management.
    /// </summary>
    public class BaseDesigner : System.Windows.Forms.Form
    {

        #region data
        protected bool canClose = false;
        protected bool _isDirty;
        public BasePropertiesPanel PropertyPanel;
        public BaseLayersPanel LayersPanel;
        public BaseStatisticsPanel StatisticsPanel;
        public BaseToolBoxPanel ToolBoxPanel;
        public BaseFavoritesPanel FavoritesPanel;
        public BaseAuditPanel AuditPanel;
        public PrintController PrintController;
        public BaseCADController ExportController;
        public CommandController CMDController;
        public Project.Project project;
        public Project.Design design;
        public AppUIController UI = null;        

        public UndoController UndoRedo;
        public UndoCommandController CommandUndoRedo;
        private int _designerID;
        protected bool fileSystemInitialized = false;
        protected EntityManager.DesignManager _designManager;
        public string DesignerName = "base";
        private string mDesignerDataPath = "";

        //command execution variable
        protected BaseCommand currentCommand = null;
        protected int lastSelectRibbonTab = 1;

        public delegate void ExecuteProjectCommandHandler(int CommandID, CommandArgs OptionalCommandArgs);

        private Random rnd = new Random();

        #endregion

        #region properties
        public bool isUpdating { get; set; }
        public bool isClosing { get; set; }
        public bool HasActivated { get; set; }

        public UndoRedo UndoRedoHelper { get; private set; }
        public BaseCommand LastCommand { get; set; }

        /// <summary>
        /// the designer's entity mananger
        /// </summary>
        public EntityManager.EntityManager EntManager
        {
            get { return _designManager == null ? null : _designManager.Entities; }
        }
        public DesignManager designManager { get { return _designManager; } set { _designManager = value; } }

        /// <summary>
        /// the title of the current designer 
        /// </summary>
        public virtual string Title { get; set; }

        public string Summary { get; set; }

        public int DesignerID
        {
            get
            {
                // The ID is created lazily from the project the first time it is read, while it is
                // still zero. Once it is set, it stays stable.
                if (_designerID == 0 && this.project != null)
                {
                    this._designerID = this.project.CreateID();
                }
                return this._designerID;
            }
            set { _designerID = value; }
        }

        public virtual System.Drawing.Image DesignerIcon16 { get { return null; } }

        public string DesignerDataPath
        {
            get
            {
                // The path is worked out once and then cached. Any non-empty value, including one
                // from the setter, skips creating the folder.
                if (String.IsNullOrEmpty(this.mDesignerDataPath) && project != null)
                {
                    if (design != null)
                    {
                        // For example, with DesignerName "base" and ID 7 this gives
                        // ProjectDataPath + "base_7\".
                        mDesignerDataPath = design.project.Properties.ProjectDataPath + DesignerName + "_" + DesignerID.ToString() + "\\";
                    }
                    else
                    {
                        mDesignerDataPath = project.Properties.ProjectDataPath;
                    }

                    // This runs only on the first computation, so the folder must already exist
                    // before later calls.
                    FileIO.CreateAndValidateDirectory(mDesignerDataPath);
                }

                return mDesignerDataPath;
            }
            set { mDesignerDataPath = value; }
        }

        public string DesignerFolderName
        {
            // This matches the last part of DesignerDataPath when there is a design. It ends with
            // a backslash.
            get { return DesignerName + "_" + DesignerID.ToString() + "\\"; }
        }

        public virtual void CreateDesignerFolder()
        {
            //it's created by the designerDataPath call
            try
            {
                FileIO.CreateAndValidateDirectory(this.DesignerDataPath);
            }
            catch (Exception er)
            {
                UI.HandleError("Cannot create directory", er, "CreateDesignerFolder()");
            }
        }

        /// <summary>
        /// A random six-digit number is appended so that imported resources do not collide.
        /// </summary>
        public string CreateResourceFileName(string originalFileName, string extensionNoPeriod)
        {
            string realResourceFolder = DesignerDataPath + "resource\\";
            if (!System.IO.Directory.Exists(realResourceFolder))
            {
                System.IO.Directory.CreateDirectory(realResourceFolder);
            }

            string filename = System.IO.Path.GetFileNameWithoutExtension(originalFileName);
            // Next(999999) gives 0 to 999998, which is not padded. A short value such as "42" will
            // not be seen as an existing suffix later.
            string number = rnd.Next(999999).ToString();
            int lastpos = filename.LastIndexOf("_");
            if(lastpos > 0)
            {
                // For example, "logo_123456" gives the suffix "123456". That number is reused, so
                // the name stays "logo_123456" and does not grow a second suffix.
                string toNumberCheck = filename.Substring(lastpos, filename.Length - lastpos).Replace("_","");
                if(toNumberCheck.Length == 6)
                {
                    int num = 0;
                    if(int.TryParse(toNumberCheck, out num))
                    {
                        //already a number;
                        filename = filename.Substring(0, lastpos);
                        // num.ToString() drops leading zeros, so "logo_012345" becomes
                        // "logo_12345".
                        number = num.ToString();
                    }
                }
            }
            return realResourceFolder + filename + "_" + number + "." + extensionNoPeriod;
        }

        public bool IsDirty { get { return _isDirty; } set { _isDirty = value; } }
        #endregion

        #region events
        public event ExecuteProjectCommandHandler ExecuteThisProjectCommand;

        #endregion
        
        
        public BaseDesigner(string title, string summary, int id, Project.Design design, Project.Project project)
        {
            InitializeComponent();
            // isUpdating stays true while the designer is built, so handlers can ignore events
            // raised during setup.
            isUpdating = true;
            this.DesignerID = id;
            this.Title = title;
            this.Summary = summary;
            this.design = design;
            this.project = project;
            // The design manager is created from the project's product schedule. project must not
            // be null.
            this._designManager = new EntityManager.DesignManager(project.ProductSchedule);
            this._designManager.Entities.ParentDesignerID = id;
            
            this.CMDController = new CommandController(this);
            UI = new AppUIController(this, project);
            UndoRedoHelper = new UndoRedo(this);
            this.UpdateCaption();
            isUpdating = false;
        }

        /// <summary>
        /// blank constructor for quick_rad windows designer basics 
        /// </summary>
        public BaseDesigner()
        {
            InitializeComponent();
        }

        #region "Designer overridden functions"

        #region form overrides

        /// <summary>
        /// Closing normally only hides the form and cancels the close. A real close happens only
        /// when canClose is true, or during an MDI parent shutdown when canClose is false.
        /// </summary>
        private void BaseDesigner_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.isClosing = true;
            if (e.CloseReason != CloseReason.MdiFormClosing || canClose)
            {
                this.Visible = false;
                e.Cancel = !canClose;
            }
        }

        #endregion

        /// <summary>
        /// called when the designer needs to save the data
        /// </summary>
        /// <param name="ScratchDirectory">the path where the designer should save it's data</param>
        public virtual void SaveDesigner(string ScratchDirectory, bool SaveAsTemplate)
        {
        }

        /// <summary>
        /// called when the designer needs to open a file
        /// </summary>
        /// <param name="ScratchDirectory"></param>
        public virtual void OpenDesigner(string ScratchDirectory, bool FromTemplate)
        {

        }

        public virtual void ApplyProjectSettings(Project.Project project, bool overrideExisting)
        {

        }

        public virtual void ApplyObjectFilter(object obj)
        {

        }
        /// <summary>
        /// applies the project settings to the designer
        /// </summary>
        /// <param name="settings"></param>
        public virtual void ApplyDesignerSettings(ApplicationSettings settings)
        {
            if (this.LayersPanel != null)
            {
                this.LayersPanel.ApplyUserSettings(this.project.settings);
            }

            if (this.PropertyPanel != null)
            {
                this.PropertyPanel.ApplyUserSettings(this.project.settings);
            }

            if (this.FavoritesPanel != null)
            {
                this.FavoritesPanel.ApplyUserSettings(this.project.settings);
            }

            if (this.AuditPanel != null)
            {
                this.AuditPanel.ApplyUserSettings(this.project.settings);
            }

            //may need to be implemented in inherited classes
            if (currentCommand != null)
            {
                currentCommand.Cancel();
            }

            // Shortcut keys are applied last, after any running command has been cancelled.
            settings.ShortCuts.ApplyShorcutKeys(this.CMDController.Commands);
        }

        /// <summary>
        /// called to show the designer, designers don't show themselves so they can be prepared in the background
        /// </summary>
        public virtual void ShowDesigner()
        {

        }

        public virtual void ActivateDesigner()
        {
            // The command in the previously active designer is told about the switch, so it can
            // follow this designer.
            if (this.project.PreviousDesigner != null && this.project.PreviousDesigner.currentCommand != null)
            {
                this.project.PreviousDesigner.currentCommand.DesignerChanged(this);
            }

            HasActivated = true;
            isClosing = false;

            // update the tool panel
            if(ToolBoxPanel != null)
                ToolBoxPanel.UpdateProjectTools();
        }
        public virtual void DeActivateDesigner()
        {

        }
        public virtual void RefreshDesigner()
        {

        }

        public virtual void RefreshDesigner(Drawing.Entity[] added, Drawing.Entity[] updated, Drawing.Entity[] removed)
        {

        }

        public virtual void UnloadDesigner()
        {

        }
        #endregion

        /// <summary>
        /// when a command is executed from the ribbon panel or the panel, this function is called,
        /// </summary>
        /// <param name="CommandID">id of the command</param>
        /// <param name="OptionalCommandArgs">looks for a tag by default</param>
        /// <returns>if the command wasn't handled by the designer and needs to be handled by the main same by commands that aren't shortcuts</returns>
        public virtual bool ExecuteCommand(int CommandID, CommandArgs OptionalCommandArgs)
        {
            return false;
        }

        /// <summary>
        /// execute a command after the first (allows for linking of commands
        /// </summary>
        /// <param name="CommandID"></param>
        /// <param name="OptionalCommandArgs"></param>
        /// <returns>true is command hasn't be handled, false if needs additional,false if no additional command should follow</returns>
        public virtual bool ExecuteCommandComplete(int CommandID, CommandArgs OptionalCommandArgs)
        {
            return true;
        }

        public virtual bool CanExecuteCommand(int CommandID, CommandArgs OptionalCommandArgs)
        {
            return true;
        }

        public virtual void UpdateCaption()
        {
            this.Text = Title;
        }

        protected void SetFormIcon(Image img)
        {
            this.Icon = Windows.SetFormIcon(img);
        }

        public virtual string GetDesignerTitle()
        {
            return Title;
        }

        /// <summary>
        /// based on a set of entities in the designer, will return an image
        /// </summary>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <param name="dbEntities">if non null, then returns image of these entities</param>
        /// <returns></returns>
        public virtual Bitmap GetImageFromEntities(int width, int height, List<Entity> dbEntities, Color? background = null)
        {
            return null;
        }

        public virtual void SelectedRibbonTabChanged(string name, int index)
        {
            lastSelectRibbonTab = index;
        }
        /// <summary>
        /// This is the hook used by UndoRedo. Subclasses return their own Memento types.
        /// </summary>
        public virtual Memento CreateMemento(IList<IXRARIX.BaseDesigner.Drawing.Entity> ents)
        {
            return new Memento(ents, this);
        }

        public virtual void ApplyMemento(Memento changeTo, Memento changeFrom)
        {

        }

        public void CloseForm()
        {
            isClosing = true;
            this.UnloadDesigner();
            // canClose must be set before Close, or FormClosing would cancel the close and only
            // hide the form.
            canClose = true;
            if (this.Visible)
            {
                this.Close();
                this.Dispose();
            }
            else
            {
                this.Close();
                this.Dispose();
            }
        }

      
        protected void designerCommand1_Executed(object sender, EventArgs e)
        {
            // This assumes the sender is a DotNetBar item that is also an ICommandSource.
            ICommandSource item = sender as ICommandSource;
            if (item.CommandParameter != null)
            {
                int CommandID = -1;
                string tag = "";
                var baseItem = (BaseItem)sender;

                if (baseItem.Tag != null)
                {
                    tag = baseItem.Tag.ToString();
                }

                // A numeric parameter is sent as an ID. Otherwise the ID stays -1, because
                // TryParse sets it to 0 on failure, and the command is then identified by its
                // name.
                if (Int32.TryParse((string)item.CommandParameter, out CommandID))
                {
                    //set the helper commandId directly from the int command id
                    ExecuteCommand(CommandID, new CommandArgs(CommandID, "",tag));
                }
                else
                {
                    //set the helper command Id by matching the command name
                    ExecuteCommand(CommandID, new CommandArgs(CommandID, baseItem.CommandParameter.ToString(),tag));
                }

            }            
        }

        public void StartCommand(string cmdName, string cmdParameter)
        {
            // ID 0 tells ExecuteCommand to find the command by the name in cmdName.
            ExecuteCommand(0, new CommandArgs(0, cmdName, cmdParameter));
        }
 
        protected void projectCommand1_Executed(object sender, EventArgs e)
        {

            ICommandSource item = sender as ICommandSource;
            string tag = "";
            if (item.CommandParameter != null)
            {
                tag = item.CommandParameter.ToString();
            }
            if (!String.IsNullOrEmpty(tag))
            {
                int CommandID = -1;
                if (Int32.TryParse(tag, out CommandID))
                {
                    BaseItem baseItem = (BaseItem)sender;                    
                    string tagBase = "";
                    if (baseItem.Tag != null && baseItem.Tag is string)
                    {                        
                        tagBase = baseItem.Tag.ToString();
                    }
                    // ExecuteThisProjectCommand is raised without a null check, so a handler must
                    // be attached before a project command fires.
                    this.ExecuteThisProjectCommand(CommandID, new CommandArgs(CommandID, "", tagBase));
                }                
            }
        }
        private void BaseDesigner_Deactivate(object sender, EventArgs e)
        {
            //deactivate any tool we may have.
            this.DeActivateDesigner();
        }

        #region command execution and handling

        /// <summary>
        /// instructs to start the specified command
        /// </summary>
        /// <param name="cmd">the command to execute</param>
        public void StartCommand(BaseCommand cmd)
        {
            // The selection is carried over from the previous command, if there was one, so the
            // new tool works on the same items. It is read before the cancel, as the status handler
            // sets currentCommand to null.
            var existing = currentCommand != null ? currentCommand.selectedEnties : cmd.selectedEnties;
            if (currentCommand != null)
            {
                currentCommand.Cancel();
            }
            SetSavedCmdProps(cmd);
            currentCommand = cmd;
            currentCommand.designer = this;
            currentCommand.OnCommandStatusChanged += CurrentCommand_OnCommandStatusChanged;
            // This is set after SetSavedCmdProps so that an override cannot replace the inherited
            // selection.
            currentCommand.selectedEnties = existing;
            currentCommand.Start();
        }

        /// <summary>
        /// if there is an active command, that command is cancelled
        /// </summary>
        public void CancelCurrentCommand()
        {
            if (currentCommand != null)
            {
                currentCommand.Cancel();
            }
        }

        protected virtual void SetSavedCmdProps(BaseCommand cmd)
        { 
        }

        #endregion

        #region command handlers
        /// <summary>
        /// lets the current command handle the mouse move, if command returns false, then the main maintenance is handled in the designer
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseMove(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseMove(e);
            }
            return false;
        }

        /// <summary>
        /// pass along to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseUp(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseUp(e);
            }
            return false;
        }

        /// <summary>
        /// pass along to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseDown(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseDown(e);
            }
            return false;
        }

        /// <summary>
        /// pass click to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseClick(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseClick(e);
            }
            return false;
        }

        /// <summary>
        /// pass double click to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseDblClick(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseDblClick(e);
            }
            return false;
        }

        /// <summary>
        /// pass wheel movement to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleMouseWheel(System.Windows.Forms.MouseEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleMouseWheel(e);
            }
            return false;
        }

        /// <summary>
        /// if command exist, then send handling of a character keyboard interaction to the command
        /// else this is a keyboard shortcut so return the command and signal for it to be executed. 
        /// checks current commands then shortcuts
        /// </summary>
        /// <param name="e"></param>
        /// <returns>bool. true if command is to be applied, false if no command is to be applied</returns>
        public virtual bool HandleKeyPress(System.Windows.Forms.KeyPressEventArgs e)
        {
            // The command gets the key first. Only keys it does not handle are raised to the UI
            // listeners.
            if (currentCommand != null)
            {
                //a command is in place, give commands a chance to override current command
                if (!currentCommand.HandleKeyPress(e))
                {
                    this.UI.RaiseKeyPressEvent(e);
                }
                
            }
            else
            {
                //let notifications know about keypress anyway
                this.UI.RaiseKeyPressEvent(e);
            }
            return false;
        }

        /// <summary>
        /// if command exist, send keyboard down interaction to the command, else this is a keyboard shortcut so return the command 
        /// and signal for command execution
        /// </summary>
        /// <param name="e"></param>
        /// <returns>bool. true if command is to be applied, false if no command is to be applied</returns>
        public virtual bool HandleKeyDown(System.Windows.Forms.KeyEventArgs e)
        {
            // Listeners are always told about key down, before any command sees the key.
            this.UI.RaiseKeyDownEvent(e);
            if (currentCommand != null)
            {                
                //a command is in place, give commands a chance to override current command
                if (!currentCommand.Overrideable)
                {
                    // A command that cannot be overridden gets every key, and shortcuts are
                    // ignored.
                    return currentCommand.HandleKeyDown(e);
                }
                else
                {
                    //give the command a chance to override the current command
                    BaseCommand cmd = this.CMDController.GetCMDByShortCut(e);
                    if (cmd != null)
                    {
                        // The shortcut command is run, but the old command is not cancelled here.
                        ExecuteCommand(cmd.ID, new CommandArgs(cmd.ID, cmd.Name, ""));
                    }
                    else
                    {
                        return currentCommand.HandleKeyDown(e);
                    }
                }
            }
            else
            {
                //get a shortcut command...
                currentCommand = this.CMDController.GetCMDByShortCut(e);
                if (currentCommand != null)
                {
                    currentCommand.OnCommandStatusChanged += CurrentCommand_OnCommandStatusChanged;
                    currentCommand.Start();
                }
            }
            return false;
        }

        /// <summary>
        /// pass along key release to command
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public virtual bool HandleKeyUp(System.Windows.Forms.KeyEventArgs e)
        {
            if (currentCommand != null)
            {
                return currentCommand.HandleKeyUp(e);
            }           
            return false;
        }
        #endregion

        public void CurrentCommand_OnCommandStatusChanged(object sender, BaseCommand.StatusTypes status, string userNotification)
        {
            if (!String.IsNullOrEmpty(userNotification))
            {
                this.UI.RaiseUpdateUIStatus1(userNotification);
            }
            if (status == BaseCommand.StatusTypes.Cancelled || status == BaseCommand.StatusTypes.Complete)
            {
                // currentCommand is cleared before CommandEnded is called, so an override can
                // start a new command without it being removed here.
                BaseCommand _tempCMD = this.currentCommand;
                if(currentCommand != null)
                {
                    this.currentCommand.OnCommandStatusChanged -= CurrentCommand_OnCommandStatusChanged;
                }
                currentCommand = null;
                CommandEnded(status, _tempCMD);

                if (status == BaseCommand.StatusTypes.Cancelled)
                    this.UI.RaiseUpdateUIStatus1("");
            }
        }

        /// <summary>
        /// override this function to pick up if a command has ended, I preferred override of the command after executing
        /// </summary>
        /// <param name="status"></param>
        /// <param name="lastCommand"></param>
        public virtual void CommandEnded(BaseCommand.StatusTypes status, BaseCommand lastCommand)
        { 
        
        }

        /// <summary>
        /// Dispose of the form and all of it's components
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            try
            {
                // Errors from disposing the base form are swallowed, so CloseForm does not throw
                // during shutdown.
                base.Dispose(disposing);
            }
            catch (Exception) { }
        }

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;
        public DevComponents.DotNetBar.Command designerCommand1;
        public DevComponents.DotNetBar.Command projectCommand1;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.designerCommand1 = new DevComponents.DotNetBar.Command(this.components);
            this.projectCommand1 = new DevComponents.DotNetBar.Command(this.components);
            this.SuspendLayout();
            // 
            // designerCommand1
            // 
            this.designerCommand1.Name = "designerCommand1";
            this.designerCommand1.Executed += new System.EventHandler(this.designerCommand1_Executed);
            // 
            // projectCommand1
            // 
            this.projectCommand1.Name = "projectCommand1";
            this.projectCommand1.Executed += new System.EventHandler(this.projectCommand1_Executed);
            // 
            // BaseDesigner
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(463, 380);
            this.Name = "BaseDesigner";
            this.Text = "BaseDesigner";
            this.Deactivate += new System.EventHandler(this.BaseDesigner_Deactivate);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BaseDesigner_FormClosing);
            this.ResumeLayout(false);
        }

        #endregion

    }
}
