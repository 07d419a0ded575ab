/*
 * Relays UI requests from designers to whatever host subscribes, through one event per request,
 * and shows a queue of non-modal notifications in a bar docked at the top of the designer. Each
 * public Raise, Set, Show or Handle method checks for a subscriber and passes its arguments
 * through, so a call with no subscriber does nothing. ShowMessageBox is the exception: it opens a
 * modal box itself, owned by the project's MDI form. The notification methods share notesList and
 * a lazily created warningBox. Whatever note is at index 0 is the one on display, and only the
 * box's click and visibility handlers remove notes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;


namespace IXRARIX.BaseDesigner
{
    public class AppUIController
    {
        /// <summary>
        /// One queued entry for the notification bar. A non-empty CommandString makes the option
        /// link visible, and CommandName becomes the link's text.
        /// </summary>
        public struct Notification
        {
            public string Message;
            public string CommandString;
            public string CommandName;
            public MessageStyle Style;
            public Priority Priority;
        }


        /// <summary>
        /// Control that the notification bar is added to. It may be null, but then any notification
        /// call throws.
        /// </summary>
        private BaseDesigner designer;
        /// <summary>
        /// Its MDIForm is the owner window for ShowMessageBox, so that method needs a non-null
        /// project.
        /// </summary>
        private IXRARIX.Project.Project project;
        /// <summary>
        /// Created on the first ShowNextNote call and reused afterwards, so its three handlers are
        /// attached only once.
        /// </summary>
        private DevComponents.DotNetBar.Controls.WarningBox warningBox;
        /// <summary>
        /// Used as a queue. Index 0 is the note being shown, and High priority notes are inserted
        /// ahead of it.
        /// </summary>
        private List<Notification> notesList = new List<Notification>();

        /// <summary>
        /// Chooses the icon, colour scheme and auto-close timeout in ShowNextNote.
        /// </summary>
        public enum MessageStyle
        {
            Info = 0,
            Warning = 1,
            Error = 2
        }

        /// <summary>
        /// ShowNotificationBar treats only High specially. The same enum is passed unchanged to
        /// status bar 1 subscribers.
        /// </summary>
        public enum Priority
        {
            Normal = 0,
            Active = 1,
            High = 2
        }

        /// <summary>
        /// Passed unchanged to side panel subscribers, which decide how each value maps to a real
        /// panel.
        /// </summary>
        public enum SidePanelTypes
        {
            Properties = 0,
            Layers = 1,
            Statistics = 2,
            Project = 3,
            Toolbox = 4,
            Favorites = 5,
            Audit = 6,
        }

        /// <summary>
        /// Passed unchanged to UIShowBackStagePanel subscribers.
        /// </summary>
        public enum backStagePanels
        {
            Info = 0,
            New = 1,
            Open = 2,
            SaveAs = 3,
            Print = 4,
            Export = 5
        }



        /// <summary>
        /// Subscribes to nothing itself; hosts attach to the events below. A null designer is
        /// accepted as long as no notification method is used.
        /// </summary>
        public AppUIController(BaseDesigner parentDesigner, IXRARIX.Project.Project project)
        {
            this.designer = parentDesigner;
            this.project = project;
        }

        /// <summary>
        /// Each event is a multicast delegate, so every subscriber runs in the order it subscribed.
        /// An exception from a subscriber propagates to whoever called the matching Raise method.
        /// </summary>
        public event AddPrintPageHandler UIAddPrintPage;
        public delegate void AddPrintPageHandler();

        public event ActivateDesignerHandler UIActivateDesigner;
        public delegate void ActivateDesignerHandler(BaseDesigner ToActivate, BaseDesigner ActivatedFrom,object args);

        public event DesignerPropsChangedHandler DesignerPropsChanged;
        public delegate void DesignerPropsChangedHandler(BaseDesigner designer);

        public event UIStatusBar1UpdateHandler UIUpdateStatus1;
        public delegate void UIStatusBar1UpdateHandler(string msg);

        public event UIStatusBar2UpdateHandler UIUpdateStatus2;
        public delegate void UIStatusBar2UpdateHandler(string msg);

        public event UIStatusBar3UpdateHandler UIUpdateStatus3;
        public delegate void UIStatusBar3UpdateHandler(string msg);

        public event UIStatusBar1PriorityHandler UIStatusBar1Priority;
        public delegate void UIStatusBar1PriorityHandler(AppUIController.Priority priority);

        public event UISelectSidePanelHandler UISelectSidePanel;
        public delegate void UISelectSidePanelHandler(AppUIController.SidePanelTypes panel);

        public event UISetSidePanelVisibilityHandler UISetSidePanelVisibility;
        public delegate void UISetSidePanelVisibilityHandler(AppUIController.SidePanelTypes panel, bool visible);

        public event UISetRibbonTabVisibleHandler UISetRibbonTabVisible;
        public delegate void UISetRibbonTabVisibleHandler(int ribbonIndex, bool visible);

        public event UIShowBackStagePanelHandler UIShowBackStagePanel;
        public delegate void UIShowBackStagePanelHandler(AppUIController.backStagePanels panel);

        public event UISelectRibbonTabHandler UISelectRibbonTab;
        public delegate void UISelectRibbonTabHandler(int index);

        public event UIRecalcRibbonHandler UIRecalcRibbon;
        public delegate void UIRecalcRibbonHandler();

        public event UIUpdateRibbonTabHandler UIUpdateRibbonTab;
        public delegate void UIUpdateRibbonTabHandler(int index, string name, bool visible, bool selected);

        public event UIShowUIBusyHandler UIShowUIBusy;
        public delegate void UIShowUIBusyHandler(bool isBuzy, bool showCircleProgress);

        public event UIShowUIProgressBarHandler UIShowUIProgressBar;
        public delegate void UIShowUIProgressBarHandler(bool isVisible, int value, int maxValue);

        public event UIErrorHandler UIHandleError;
        public delegate void UIErrorHandler(string message, System.Exception ex, string source, string otherInfo, bool handled);

        public event UISilentErrorLogHandler UIHandleSilentError;
        public delegate void UISilentErrorLogHandler(string message, System.Exception ex, string source, string otherInfo);

        public event UIAddLogEntryHandler UIAddLogEntry;
        public delegate void UIAddLogEntryHandler(string message, string features, string parameters);

        public event UIShowToastNoteHandler UIShowToastNote;
        public delegate void UIShowToastNoteHandler(string message, bool isError);

        public event UISetCopyPasteHandler UISetCopyPaste;
        public delegate void UISetCopyPasteHandler(bool enableCut, bool enableCopy, bool enablePaste);

        public event UISetUndoHandler UISetUndo;
        public delegate void UISetUndoHandler(bool enableUndo, string undoActionName, bool enableRedo, string redoActionName);

        public event UISetPropertiesHandler UISetProperties;
        public delegate void UISetPropertiesHandler(bool enablePropButton);

        public event UIHandleKeyDownEventHandler UIHandleKeyDownEvent;
        public delegate void UIHandleKeyDownEventHandler(KeyEventArgs e);

        public event UIHandleKeyPressEventHandler UIHandleKeyPressEvent;
        public delegate void UIHandleKeyPressEventHandler(KeyPressEventArgs e);


        /// <summary>
        /// Same pattern as every relay below: invoking an event that has no subscribers throws
        /// NullReferenceException, so the null check turns the call into a no-op instead.
        /// </summary>
        public void RaiseKeyDownEvent(KeyEventArgs e)
        {
            if (this.UIHandleKeyDownEvent != null)
            {
                this.UIHandleKeyDownEvent(e);
            }
        }

        public void RaiseKeyPressEvent(KeyPressEventArgs e)
        {
            if (this.UIHandleKeyPressEvent != null)
            {
                this.UIHandleKeyPressEvent(e);
            }
        }

        /// <summary>
        /// The parameter hides the designer field, so subscribers receive the designer passed in,
        /// not the one this controller was built with.
        /// </summary>
        public void RaiseDesignerPropsChanged(BaseDesigner designer)
        {
            if (this.DesignerPropsChanged != null)
            {
                this.DesignerPropsChanged(designer);
            }
        }

        public void RaiseAddPrintPage()
        {
            if (this.UIAddPrintPage != null)
            {
                this.UIAddPrintPage();
            }
        }

        /// <summary>
        /// All three arguments go to subscribers untouched. This class never inspects args.
        /// </summary>
        public void RaiseActivateDesigner(BaseDesigner ToActivate, BaseDesigner ActivatedFrom,object args)
        {
            if (this.UIActivateDesigner != null)
            {
                this.UIActivateDesigner(ToActivate, ActivatedFrom,args);
            }
        }

        /// <summary>
        /// Status channels 1, 2 and 3 are separate events, so a host can subscribe to any subset of
        /// them.
        /// </summary>
        public void RaiseUpdateUIStatus1(string msg)
        {
            if (this.UIUpdateStatus1 != null)
            {
                this.UIUpdateStatus1(msg);
            }
        }

        public void RaiseUpdateUIStatus2(string msg)
        {
            if (this.UIUpdateStatus2 != null)
            {
                this.UIUpdateStatus2(msg);
            }
        }

        public void RaiseUpdateUIStatus3(string msg)
        {
            if (this.UIUpdateStatus3 != null)
            {
                this.UIUpdateStatus3(msg);
            }
        }

        /// <summary>
        /// Only status bar 1 has a priority event. Normal, Active and High reach subscribers
        /// unchanged.
        /// </summary>
        public void RaiseUIStatus1SetPriority(AppUIController.Priority priority)
        {
            if (this.UIStatusBar1Priority != null)
            {
                this.UIStatusBar1Priority(priority);
            }
        }

        public void RaiseUISelectSidePanel(AppUIController.SidePanelTypes panel)
        {
            if (this.UISelectSidePanel != null)
            {
                this.UISelectSidePanel(panel);
            }
        }

        public void RaiseUISetSidePanelVisibility(AppUIController.SidePanelTypes panel, bool visible)
        {
            if (this.UISetSidePanelVisibility != null)
            {
                this.UISetSidePanelVisibility(panel, visible);
            }
        }

        /// <summary>
        /// The index is not range-checked here; any int reaches the subscriber.
        /// </summary>
        public void RaiseRibbonTabVisible(int ribbonIndex, bool visible)
        {
            if (this.UISetRibbonTabVisible != null)
            {
                this.UISetRibbonTabVisible(ribbonIndex, visible);
            }
        }

        public void RaiseUIShowBackStagePanel(AppUIController.backStagePanels panel)
        {
            if (this.UIShowBackStagePanel != null)
            {
                this.UIShowBackStagePanel(panel);
            }
        }

        public void RaiseUISelectRibbonTab(int index)
        {
            if (this.UISelectRibbonTab != null)
            {
                this.UISelectRibbonTab(index);
            }
        }

        public void RaiseUIRecalcRibbon()
        {
            if (this.UIRecalcRibbon != null)
            {
                this.UIRecalcRibbon();
            }
        }

        /// <summary>
        /// Sets name, visibility and selection of one tab in a single event, so a subscriber can
        /// apply them together.
        /// </summary>
        public void UpdateRibbonTab(int index,string name, bool visible,bool selected)
        {
            if (this.UIUpdateRibbonTab != null)
            {
                this.UIUpdateRibbonTab(index, name, visible, selected);
            }
        }

        /// <summary>
        /// When isBusy is false, showCircleProgress is still forwarded as given.
        /// </summary>
        public void ShowUIBusy(bool isBusy, bool showCircleProgress)
        {
            if (this.UIShowUIBusy != null)
            {
                UIShowUIBusy(isBusy, showCircleProgress);
            }
        }

        /// <summary>
        /// Nothing is validated here. For example, value 5 with maxValue 3 reaches subscribers as 5
        /// and 3.
        /// </summary>
        public void ShowProgressBar(bool isVisible, int value, int maxValue)
        {
            if (this.UIShowUIProgressBar != null)
            {
                UIShowUIProgressBar(isVisible, value, maxValue);
            }
        }


        public void SetCopyPasteUI(bool enableCut, bool enableCopy, bool enablePaste)
        {
            if (this.UISetCopyPaste != null)
            {
                this.UISetCopyPaste(enableCut, enableCopy, enablePaste);
            }
        }

        /// <summary>
        /// Sends empty strings as both action names, for callers that only toggle the buttons.
        /// </summary>
        public void SetUndoUI(bool enableUndo, bool enableRedo)
        {
            if (this.UISetUndo != null)
            {
                this.UISetUndo(enableUndo, "", enableRedo, "");
            }
        }


        public void SetUndoUI(bool enableUndo, string undoActionName, bool enableRedo, string redoActionName)
        {
            if (this.UISetUndo != null)
            {
                this.UISetUndo(enableUndo, undoActionName, enableRedo, redoActionName);
            }
        }


        public void SetPropertiesUI(bool enablePropButton)
        {
            if (this.UISetProperties != null)
            {
                UISetProperties(enablePropButton);
            }
        }

        /// <summary>
        /// Both HandleError overloads always pass handled as true. This one also sends an empty
        /// otherInfo.
        /// </summary>
        public void HandleError(string message, System.Exception ex, string source)
        {
            if (this.UIHandleError != null)
            {
                this.UIHandleError(message, ex, source, "", true);
            }
        }

        public void HandleError(string message, System.Exception ex, string source, string otherInfo)
        {
            if (this.UIHandleError != null)
            {
                this.UIHandleError(message, ex, source, otherInfo, true);
            }
        }

        public void AddLogEntry(string message, string features, string parameters)
        {
            if (this.UIAddLogEntry != null)
            {
                this.UIAddLogEntry(message, features, parameters);
            }
        }


        /// <summary>
        /// Goes to a separate event from HandleError and carries no handled flag, so a host can log
        /// without showing anything.
        /// </summary>
        public void SilentlyLogError(string message, System.Exception ex, string source, string otherInfo)
        {
            if (this.UIHandleSilentError != null)
            {
                this.UIHandleSilentError(message, ex, source, otherInfo);
            }
        }

        /// <summary>
        /// Not event based: this blocks until the user closes the box and returns the button they
        /// chose. Title and message are swapped into the order MessageBoxEx.Show takes them.
        /// </summary>
        public System.Windows.Forms.DialogResult ShowMessageBox(string title, string message, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon, System.Windows.Forms.MessageBoxDefaultButton defaultbutton = System.Windows.Forms.MessageBoxDefaultButton.Button1)
        {
            return DevComponents.DotNetBar.MessageBoxEx.Show(this.project.MDIForm, message, title, buttons, icon, defaultbutton);
        }

        public void ShowToastNote(string message, bool isError)
        {
            if (this.UIShowToastNote != null)
            {
                this.UIShowToastNote(message, isError);
            }
        }



        /// <summary>
        /// Show a notification message in a nice unobtrusive manner i.e no modal dialog. Info and warning notes close
        /// after a short timeout, error notes stay until dismissed with the 'x' button or the optional command link
        /// </summary>
        /// <param name="msg">The message to display in the notification</param>
        /// <param name="command">The command string attached to the displayed option link</param>
        /// <param name="commandName">The name of the command as it appears in the option link</param>
        /// <param name="style">The style of notication. Determines the background display color and icon used</param>
        /// <param name="priority">High priority notes are shown before all queued notes</param>
        public void ShowNotificationBar(string msg, string command, string commandName, AppUIController.MessageStyle style, AppUIController.Priority priority = AppUIController.Priority.Normal)
        {
            // Priority is copied into the note, but ordering is decided from the argument in the
            // next step.
            Notification note = new Notification { Message = msg, CommandString = command, CommandName = commandName, Style = style, Priority = priority };

            // Example: with queue [A shown, B], a High note C makes it [C, A, B]. C replaces A on
            // screen at once, and A is shown again after C is dismissed.
            if (priority == AppUIController.Priority.High)
            {
                notesList.Insert(0, note);
            }
            else
            {
                notesList.Add(note);
            }
            // For a non-High note the head is unchanged, so the current note is redisplayed and
            // the new one waits its turn.
            ShowNextNote();
        }

        /// <summary>
        /// Clears the queue and hides the bar. If the bar does not exist yet, it is created first,
        /// so this also throws when there is no designer.
        /// </summary>
        public void CancelNotifications()
        {
            this.notesList.Clear();
            // With the list empty, ShowNextNote takes the hide branch. VisibleChanged then sees
            // Count 0 and removes nothing.
            ShowNextNote();
        }

        /// <summary>
        /// Shows the note at the head of the queue, or hides the box when the queue is empty. It
        /// never removes anything itself; only the two click handlers and the auto-close handler
        /// dequeue.
        /// </summary>
        void ShowNextNote()
        {
            // Runs once per controller. Afterwards the existing box is reused for every note.
            if (this.warningBox == null)
            {
                if (this.designer == null)
                {
                    throw new System.Exception("Cannot call this unless a designer is specified in the constructor.");
                }

                warningBox = new DevComponents.DotNetBar.Controls.WarningBox();
                // The box is added to the designer's controls before docking, and then raised to
                // the front of their z-order.
                designer.Controls.Add(warningBox);
                warningBox.Dock = System.Windows.Forms.DockStyle.Top;
                warningBox.CloseClick += new System.EventHandler(WarningBox_CloseClick);
                warningBox.OptionsClick += new System.EventHandler(WarningBox_OptionsClick);
                warningBox.VisibleChanged += new System.EventHandler(WarningBox_VisibleChanged);
                warningBox.BringToFront();
            }

            // The head is read but not removed, so the same note is redisplayed until a handler
            // dequeues it.
            if (notesList.Count > 0)
            {
                Notification note = notesList[0];

                warningBox.Text = note.Message;

                // The link appears only when a command is attached. The command string is kept in
                // Tag, and OptionsClick in this class only dequeues the note.
                warningBox.OptionsButtonVisible = !String.IsNullOrEmpty(note.CommandString);
                warningBox.OptionsText = note.CommandName;
                warningBox.Tag = note.CommandString;

                // A style cast from an int outside the three values matches no case. It keeps
                // whatever image, colours and timeout the previous note left on the box.
                switch (note.Style)
                {
                    case AppUIController.MessageStyle.Info:
                        warningBox.Image = IXRARIX.BaseDesigner.Properties.Resources.information;
                        warningBox.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Yellow;
                        // Info and Warning share the colour scheme and timeout and differ only by
                        // icon. Error sets the timeout to 0.
                        warningBox.AutoCloseTimeout = 4;
                        break;

                    case AppUIController.MessageStyle.Warning:
                        warningBox.Image = IXRARIX.BaseDesigner.Properties.Resources.exclamation;
                        warningBox.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Yellow;
                        warningBox.AutoCloseTimeout = 4;
                        break;

                    case AppUIController.MessageStyle.Error:
                        warningBox.Image = IXRARIX.BaseDesigner.Properties.Resources.exclamation;
                        warningBox.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Red;
                        warningBox.AutoCloseTimeout = 0;
                        break;
                }


                // If the box is already visible, showing it does not change visibility, so
                // VisibleChanged does not fire and nothing is dequeued.
                warningBox.Show();

            }
            else
            {
                // This Hide raises VisibleChanged, but that handler needs a non-empty list, so it
                // does not remove or recurse.
                this.warningBox.Hide();
            }


        }


        /// <summary>
        /// Dismissing removes the head note, then shows the next one or hides the bar. The Count
        /// check guards against a click arriving when the queue is already empty.
        /// </summary>
        void WarningBox_CloseClick(object sender, System.EventArgs e)
        {
            if (this.notesList != null && this.notesList.Count > 0)
            {
                this.notesList.RemoveAt(0);
            }
            ShowNextNote();
        }

        /// <summary>
        /// Handled exactly like a close: the note is dequeued and the queue advances.
        /// </summary>
        void WarningBox_OptionsClick(object sender, System.EventArgs e)
        {
            if (this.notesList != null && this.notesList.Count > 0)
            {
                this.notesList.RemoveAt(0);
            }
            ShowNextNote();
        }

        /// <summary>
        /// The box hides itself when an info or warning note times out; that note is dequeued and
        /// the next one shown. Hiding because the designer is hidden is ignored.
        /// </summary>
        private void WarningBox_VisibleChanged(object sender, System.EventArgs e)
        {
            // Example: with queue [A, B], A times out and the box hides while its parent is
            // visible. A is removed and B is shown. If the parent is hidden, the queue is left as
            // it is.
            if (!this.warningBox.Visible && this.warningBox.Parent != null && this.warningBox.Parent.Visible && this.notesList.Count > 0)
            {
                this.notesList.RemoveAt(0);
                ShowNextNote();
            }
        }
    }
}
