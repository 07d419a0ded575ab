/*
 * Shows a file-path property as a short file name in a text box, with the full path as its
 * tooltip. RenderPropertyValue loads the value through SetFile, or shows "[...]" when selections
 * differ. SaveChangesnoTimerCalls writes the stored path to the selected objects only when that
 * file exists, and otherwise raises a notification.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public partial class FileProperty : BaseProperty
    {
        public enum fileTypes { image, CAD, text }
        public fileTypes FileType;

        public FileProperty()
        {
            InitializeComponent();
        }
        /// <summary>
        /// FileType is the value btnSelect_Click switches on; the text box is editable only when
        /// the property is not read-only.
        /// </summary>
        public FileProperty(BaseDesigner designer, PropertyDescriptor propDesc, object obj, fileTypes fileType) : base(designer, propDesc, obj)
        {
            InitializeComponent();
            ApplyLabel(MyProperty.Name);
            FileType = fileType;
            txtValue.Enabled = !MyProperty.ReadOnly;

            txtValue.TextChanged += TxtValue_TextChanged;
        }

        string fileName = "";
        string justName = "";
        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
        {
            base.RenderPropertyValue(value, allSelectionsTheSame);

            fileName = (string)MyProperty.Value;
            SetFile(fileName);

            // When all selections match, the first property object's value replaces
            // MyProperty.Value; otherwise fileName is cleared so no path is held for a save.
            if (allSelectionsTheSame)
            {
                fileName = (string)MyProperty.PropertyObjects[0].defaultValue;
                SetFile(fileName);
            }
            else
            {
                fileName = "";
                txtValue.Text = "[...]";
                toolTip1.SetToolTip(txtValue, "Multiple files selected");
            }
        }

        /// <summary>
        /// Drops the folder and extension, then a trailing underscore part of 6 or 7 characters
        /// counting the underscore: "C:\img\logo_123456.png" shows "logo", while "a_b" keeps "_b";
        /// an underscore at index 0 is never cut.
        /// </summary>
        void SetFile(string f)
        {
            fileName = f;
            // A null path yields null here, which becomes an empty name.
            justName = System.IO.Path.GetFileNameWithoutExtension(f) ?? "";

            int i = justName.LastIndexOf("_");
            if (i > 0)
            {
                string t = justName.Substring(i, justName.Length - i);
                if (t.Length == 6 || t.Length == 7)
                {
                    justName = justName.Substring(0, i);
                }
            }

            txtValue.Text = justName;
            toolTip1.SetToolTip(txtValue, f);
        }


        private void TxtValue_TextChanged(object sender, EventArgs e)
        {
            ValueChanged = true;
        }

        /// <summary>
        /// Always reports no pending change, so a HasPropertyChanges caller never triggers a save
        /// from this editor.
        /// </summary>
        public override bool HasPropertyChanges(bool fromPropertyTimer)
        {
            return false;
        }

        private bool SaveChangesnoTimerCalls()
        {
            if (System.IO.File.Exists(fileName))
            {
                SaveToSelectedObjects(fileName);
                ValueChanged = false;
                CancelNotifications();
                return true;
            }
            ShowNotification(MyProperty.Name + " not found : " + fileName);
            
            return false;
        }

        private void btnSelect_Click(object sender, EventArgs e)
        {
            switch (FileType)
            {
                case fileTypes.image:
                    break;
                case fileTypes.CAD:
                    break;
                case fileTypes.text:
                    break;
            }
        }
    }
}
