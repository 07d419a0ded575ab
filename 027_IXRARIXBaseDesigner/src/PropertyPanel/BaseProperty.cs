/*
 * A row control for a property grid: each instance shows one property of one or more selected
 * objects and writes edits back to all of them. The constructor reads the value through a
 * PropertyDescriptor, picks command or entity colours and stores a PropInfo whose PropertyObjects
 * list holds one descriptor, owner and value entry per selected object. AddEntityToList grows that
 * list and AllValuesTheSame compares its values. Derived editors override RenderPropertyValue to
 * show a value and HasPropertyChanges to detect an edit, then call SaveToSelectedObjects. That
 * method brackets the writes with undo and redo snapshots, raises PropertyValueChanged and commits
 * an undo point, while resizes are passed on through PropSizeChanged.
 */
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    /// <summary>
    /// Base class for the typed editors; on its own it shows only a label, and its
    /// RenderPropertyValue, Update and CheckForUpdatesFromTimer hooks do nothing while
    /// HasPropertyChanges returns false.
    /// </summary>
    public class BaseProperty : UserControl
    {
        public bool isUpdating = false;
        /// <summary>
        /// Background chosen by the PropertyType setter, restored by ApplyLabel so reapplying a
        /// label returns the row to its command or entity colour.
        /// </summary>
        private Color defBackColor;
        protected BaseDesigner designer;
        /// <summary>
        /// Cached result of AllValuesTheSame; once it turns false the getter returns false without
        /// rescanning, so it stays false for the life of the control.
        /// </summary>
        protected bool _AllValuesTheSame = true;
        protected bool _isValid = true;
        /// <summary>
        /// Ratio of the project DPI to 96, so 144 DPI gives 1.5; it stays 1 when the DPI truncates
        /// to 96.
        /// </summary>
        protected float dpiScale = 1;
        protected int maxLabelLength = 128;

        /// <summary>
        /// Holds the displayed property and the objects it applies to; ReloadProperty and
        /// AddEntityToList change its PropertyObjects list.
        /// </summary>
        public PropInfo MyProperty { get; set; }
        public bool ValueChanged { get; set; }

        private PropertyTypes _PropertyType = PropertyTypes.Entity;
        private Color _BackColor = Color.White;
        private Color _AccentColor = Color.White;
        public bool IsValid
        {
            get { return _isValid; }
            set { _isValid = value; }
        }
        public PropertyTypes PropertyType
        {
            get { return _PropertyType; }
            // Reads colours from designer.project.settings, so designer must be set before this is
            // assigned; the three-argument constructor sets it first.
            set
            {
                _PropertyType = value;
                if (_PropertyType == PropertyTypes.Command)
                {
                    this.BackColor = designer.project.settings.AccentColor;
                    this.lblLabel.ForeColor = designer.project.settings.FontColor;
                }
                else
                {
                    this.BackColor = designer.project.settings.PanelBackground;
                }
                // Saved so ApplyLabel can restore this colour later.
                defBackColor = this.BackColor;
            }
        }

        /// <summary>
        /// The class-based datasource for a property
        /// </summary>
        public class PropInfo
        {
            public string Name;
            public string Category;
            public object Value;
            public string ToolTip;
            public bool ReadOnly;
            /// <summary>
            /// One entry per selected object; the first comes from the constructor or
            /// ReloadProperty, the rest from AddEntityToList.
            /// </summary>
            public List<PropertyObject> PropertyObjects;
            public PropInfo()
            {
                PropertyObjects = new List<PropertyObject>();
            }
        }

        /// <summary>
        /// A property object that can be multi-valued.
        /// </summary>
        public class PropertyObject
        {
            public PropertyDescriptor propDesc;
            public object ParentClass;
            /// <summary>
            /// Last value read from or written to ParentClass; AllValuesTheSame compares these, and
            /// SaveToSelectedObjects overwrites them with the new value.
            /// </summary>
            public object defaultValue;
            public PropertyObject(PropertyDescriptor prop, object obj, object value)
            {
                propDesc = prop;
                ParentClass = obj;
                defaultValue = value;
            }
        }

        public BaseProperty()
        {
            InitializeComponent();
        }

        public BaseProperty(BaseDesigner designer)
        {
            InitializeComponent();
            this.designer = designer;
        }

        /// <summary>
        /// Reads the current value through propDesc, sets colours and DPI scale, and leaves
        /// MyProperty with a single PropertyObject for parentObject; derived constructors run this
        /// before building their own editor controls.
        /// </summary>
        public BaseProperty(BaseDesigner designer, PropertyDescriptor propDesc, object parentObject)
        {
            InitializeComponent();
            this.designer = designer;
            this.lblLabel.ForeColor = designer.project.settings.AtlernateFontColor;
            _AccentColor = designer.project.settings.AccentColor;
            _BackColor = designer.project.settings.PanelBackground;
            float defDpi = designer.project.settings.DPI;
            dpiScale = 1;
            // The float DPI is truncated before the test, so a value such as 96.5 keeps the scale
            // at 1.
            if ((int)designer.project.settings.DPI != 96)
            {
                dpiScale = defDpi / 96;
            }
            PropInfo propInfo = new PropInfo();

            //define basic property settings
            propInfo.Category = propDesc.Category;
            propInfo.Name = propDesc.DisplayName;
            propInfo.ReadOnly = propDesc.IsReadOnly;
            propInfo.ToolTip = propDesc.Description;
            object val = propDesc.GetValue(parentObject);

            //if the type is a command, set the background as so
            if (parentObject is BaseCommand || propDesc.PropertyType == typeof(BaseCommand))
            {
                // A property counts as a command row when its owner is a BaseCommand or its
                // declared type is BaseCommand; the command's Name then replaces the category so
                // the row groups under that command.
                BaseCommand thisCommand = null;
                if (parentObject is BaseCommand)
                {
                    thisCommand = (BaseCommand)parentObject;
                }
                else if (val is BaseCommand)
                {
                    thisCommand = (BaseCommand)val;
                }
                if (thisCommand != null)
                {
                    propInfo.Category = thisCommand.Name;
                }
                // Assigned through the setter so the background and defBackColor follow the row
                // type.
                this.PropertyType = PropertyTypes.Command;
            }
            else
            {
                this.PropertyType = PropertyTypes.Entity;
            }
            propInfo.Value = val;
            // The value read here also becomes the entry's defaultValue, the baseline that
            // AllValuesTheSame compares.
            propInfo.PropertyObjects.Add(new PropertyObject(propDesc, parentObject, propInfo.Value));
            this.MyProperty = propInfo;
            this.Dock = DockStyle.Top;
            // Only this constructor wires these handlers; the parameterless and designer-only
            // constructors leave resize notification and enable propagation unhooked.
            this.Resize += BaseProperty_Resize;
            this.EnabledChanged += BaseProperty_EnabledChanged;
        }

        public delegate void PropValueChangedHandler(object sender, object value);
        public delegate void PropSizeChangedHandler(object sender, BaseProperty prop);
        public event PropValueChangedHandler PropertyValueChanged;
        public event PropSizeChangedHandler PropSizeChanged;

        /// <summary>
        /// The type of BaseProperty being loaded - created for commands and entities.
        /// </summary>
        public enum PropertyTypes { Entity, Command };

        /// <summary>
        /// Re-loads a property from an existing property object.
        /// </summary>
        /// <param name="propDesc">The existing property descriptor</param>
        /// <param name="parentObject">The parent object in which the property resides.</param>
        public virtual void ReloadProperty(PropertyDescriptor propDesc, object parentObject)
        {
            // Refreshes the row for a new owner: a throwing getter yields a null value instead of
            // an exception, and the list is cleared so any earlier multi-selection collapses to
            // this one object.
            PropInfo info = this.MyProperty;
            try
            {
                info.Value = propDesc.GetValue(parentObject);
            }
            catch (Exception)
            {
                info.Value = null;
            }

            info.PropertyObjects.Clear();
            info.PropertyObjects.Add(new PropertyObject(propDesc, parentObject, info.Value));
            MyProperty = info;
        }

        /// <summary>
        /// Applies a label to a given property. This also applies the category color to the label.
        /// </summary>
        /// <param name="label"></param>
        public virtual void ApplyLabel(string label)
        {
            //apply label
            lblLabel.Text = label;
            // Restores the type colour; command rows then get a white label and return before the
            // settings font colour that entity rows use.
            this.BackColor = defBackColor;
            if (_PropertyType == PropertyTypes.Command)
            {
                lblLabel.ForeColor = Color.White;
                return;
            }
            lblLabel.ForeColor = designer.project.settings.AtlernateFontColor;
        }

        /// <summary>
        /// Determines if all the values for a given property are the same
        /// </summary>
        public bool AllValuesTheSame
        {
            // Compares each entry's defaultValue with the previous one: doubles after rounding to
            // 3 decimals (1.0004 and 1.0001 both give 1.000 and match, 1.2344 and 1.2346 give
            // 1.234 and 1.235 and differ), enums and ints by integer value, colours with Equals,
            // anything else with object.Equals. An empty or single-entry list counts as all the
            // same.
            get
            {
                if (_AllValuesTheSame == false)
                {
                    return false;
                }
                bool allTheSame = true;
                int i = 0;
                object lastVal = null;
                foreach (PropertyObject p in MyProperty.PropertyObjects)
                {
                    if (i > 0)
                    {
                        if (p.defaultValue is double)
                        {
                            // The branch is picked by the current entry's type alone and the
                            // previous value is cast to the same type, so entries are expected to
                            // hold the same kind of value.
                            if (Math.Round((double)p.defaultValue, 3) != Math.Round((double)lastVal, 3))
                            {
                                allTheSame = false;
                            }
                        }
                        else if (p.defaultValue is Enum)
                        {
                            if ((int)p.defaultValue != (int)lastVal)
                            {
                                allTheSame = false;
                            }
                        }
                        else if (p.defaultValue is Color)
                        {
                            if (p.defaultValue.Equals(lastVal) == false)
                            {
                                allTheSame = false;
                            }
                        }
                        else if (p.defaultValue is int)
                        {
                            if ((int)p.defaultValue != (int)lastVal)
                            {
                                allTheSame = false;
                            }
                        }
                        else if (!object.Equals(p.defaultValue, lastVal))
                        {
                            allTheSame = false;
                        }
                    }
                    lastVal = p.defaultValue;
                    i++;
                }
                // Only reached while the cache is true, so this is the one place it can flip to
                // false.
                this._AllValuesTheSame = allTheSame;
                return allTheSame;
            }
        }

        /// <summary>
        /// Mirrors the row's Enabled state onto each direct child, such as the label and the editor
        /// control.
        /// </summary>
        private void BaseProperty_EnabledChanged(object sender, EventArgs e)
        {
            foreach (Control ctl in this.Controls)
            {
                ctl.Enabled = this.Enabled;
            }
        }

        /// <summary>
        /// Attempts to send a notification back to the user using the designer's internal bar/label update function
        /// </summary>
        /// <param name="message">The message to display for the user</param>
        protected void ShowNotification(string message)
        {
            // Prefixes the message with a bold "Properties" tag for the designer's notification
            // bar and always uses warning style and normal priority.
            this.designer.UI.ShowNotificationBar("<b>Properties</b> - " + message, "", "", AppUIController.MessageStyle.Warning, AppUIController.Priority.Normal);
        }

        protected void CancelNotifications()
        {
            this.designer.UI.CancelNotifications();
        }

        protected void HideNotification(string message)
        {
            
        }

        /// <summary>
        /// Adds an entity to the list of available properties to update.
        /// </summary>
        /// <param name="propDesc"></param>
        /// <param name="obj"></param>
        public virtual void AddEntityToList(PropertyDescriptor propDesc, object obj)
        {
            // Adds another selected object to the row, capturing its current value so
            // AllValuesTheSame can tell whether the selection is mixed.
            MyProperty.PropertyObjects.Add(new PropertyObject(propDesc, obj, propDesc.GetValue(obj)));
        }

        /// <summary>
        /// Updates the display to the given value. This stops recursion in change/update events.
        /// </summary>
        /// <param name="value"></param>
        public virtual void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            
        }

        /// <summary>
        /// Lets the panel relay out when a row changes size, for example when a derived constructor
        /// sets Height.
        /// </summary>
        private void BaseProperty_Resize(object sender, EventArgs e)
        {
            if (PropSizeChanged != null)
                PropSizeChanged.Invoke(this, this);
        }

        public virtual bool HasPropertyChanges(bool fromPropertyTimer)
        {
            return false;
        }

        public virtual void Update(object obj)
        {
            
        }

        public virtual void CheckForUpdatesFromTimer()
        {
            
        }

        /// <summary>
        /// The undo snapshot is taken before any write and the redo snapshot after the writes and
        /// the change event; CreateUndoItem then commits the pair as one undo point.
        /// </summary>
        protected virtual void SaveToSelectedObjects(object value)
        {
            designer.UndoRedoHelper.CreateUndo(this.PullEntsFromInstanceInfo(designer.PropertyPanel.SelectedEntities));
            try
            {
                // Writes the same value to every selected object; defaultValue is updated first so
                // AllValuesTheSame sees the new value.
                foreach (PropertyObject p in MyProperty.PropertyObjects)
                {
                    p.defaultValue = value;
                    p.propDesc.SetValue(p.ParentClass, value);
                }
            }
            catch (Exception e)
            {
                // A setter that throws stops the loop, leaving earlier objects changed; the error
                // is reported and the event, redo snapshot and undo commit still run.
                designer.UI.HandleError("Cannot set property.", e, "SaveToSelectedObjects");
            }
            FirePropertyChanged(value);
            designer.UndoRedoHelper.CreateRedo(this.PullEntsFromInstanceInfo(designer.PropertyPanel.SelectedEntities));
            CreateUndoItem();
        }

        /// <summary>
        /// Swaps each BaseInstanceInfo in the selection for the entity its GetEntity returns and
        /// keeps other entities as they are; a null selection yields an empty array.
        /// </summary>
        protected virtual Entity[] PullEntsFromInstanceInfo(IList<Entity> selected)
        {
            List<Entity> ents = new List<Entity>();
            if (selected != null) {
                foreach (Entity e in selected)
                {
                    if (e is BaseInstanceInfo)
                    {
                        BaseInstanceInfo info = (BaseInstanceInfo)e;
                        ents.Add(info.GetEntity());
                    }
                    else
                    {
                        ents.Add(e);
                    }
                }
                return ents.ToArray();
            }
            return ents.ToArray();
            
        }

        /// <summary>
        /// Commits an undo point only when the helper has both a before and an after snapshot and a
        /// command undo stack exists; the label defaults to "Property Changes" when no override is
        /// given, and the method returns false in every case.
        /// </summary>
        protected bool CreateUndoItem(string undoMessageOverride = null)
        {
            if (designer.UndoRedoHelper.BeforeSet && designer.UndoRedoHelper.AfterSet && designer != null)
                if (designer.CommandUndoRedo != null)
                    designer.CommandUndoRedo.CommitUndoPoint(string.IsNullOrEmpty(undoMessageOverride) ? "Property Changes" : undoMessageOverride, designer.UndoRedoHelper);
            return false;
        }

        /// <summary>
        /// Raises PropertyValueChanged with the new value; SaveToSelectedObjects calls it after the
        /// writes.
        /// </summary>
        public virtual void FirePropertyChanged(object value)
        {
            if (PropertyValueChanged != null)
            {
                PropertyValueChanged.Invoke(this, value);
            }
        }

        #region UI Members

        /// <summary>
        /// Disposes of local assets.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        #region "UI Assets"
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.Label lblLabel;
        #endregion

        private void InitializeComponent()
        {
            this.lblLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblLabel
            // 
            this.lblLabel.AutoSize = true;
            this.lblLabel.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabel.ForeColor = System.Drawing.Color.White;
            this.lblLabel.Location = new System.Drawing.Point(7, 8);
            this.lblLabel.Name = "lblLabel";
            this.lblLabel.Size = new System.Drawing.Size(72, 15);
            this.lblLabel.TabIndex = 6;
            this.lblLabel.Text = "My Property";
            // 
            // BaseProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.FromArgb(45, 45, 45);
            this.Controls.Add(this.lblLabel);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "BaseProperty";
            this.Size = new System.Drawing.Size(289, 32);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
