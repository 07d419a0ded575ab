/*
 * Shows a Windows Forms open or save file dialog through a COM class, whose settings the caller
 * sets as properties before calling ShowDialog and reads back afterwards. Each ShowDialog call
 * builds a new SaveFileDialog or OpenFileDialog, copies the stored settings onto it, shows it
 * either owned by a raw window handle via WindowWrapper or without an owner, and maps the Windows
 * Forms result to the COM-visible enum. Filename and FilterIndex are overwritten only when the
 * user confirms with OK.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace DrareVo
{
    // CALLER should do Type tComDLLObj = Type.GetTypeFromCLSID(CLSID_VisualNETDialog, true)
    // then tComDLLObj.InvokeMember(...)
    // These are our interactions with the COM DLL:
    [GuidAttribute("49244753-4A9A-4A20-8321-FF3CE0691436"), ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class VisualNETDialog : IVisualNETDialog
    {
        // member data
        private int _ownerHwnd;
        private string _filter;
        private int _filterIndex;
        private string _filename;
        private string _initialDirectory;
        private string _defaultExtension;
        private string _title;
        private bool _checkIfFileExists;
        private bool _checkIfPathExists;
        private bool _warnIfFileAlreadyExists; // overwrite warning
        /// <summary>
        /// Set at the start of each ShowDialog call and read only within that call.
        /// </summary>
        private VisualNetDialogType _dialogType;

        // MEMBER PROPERTIES:
        public string Filter
        {
            get { return _filter; }
            set { _filter = value; }
        }
        public int FilterIndex
        {
            get { return _filterIndex; }
            set { _filterIndex = value; }
        }
        public string Filename
        {
            get { return _filename; }
            set { _filename = value; }
        }
        public string InitialDirectory
        {
            get { return _initialDirectory; }
            set { _initialDirectory = value; }
        }
        public string DefaultExtension
        {
            get { return _defaultExtension; }
            set { _defaultExtension = value; }
        }
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }
        public bool CheckIfFileExists
        {
            get { return _checkIfFileExists; }
            set { _checkIfFileExists = value; }
        }
        public bool CheckIfPathExists
        {
            get { return _checkIfPathExists; }
            set { _checkIfPathExists = value; }
        }
        public bool WarnIfFileAlreadyExists
        {
            get { return _warnIfFileAlreadyExists; }
            set { _warnIfFileAlreadyExists = value; }
        }

        /////////////////////////////////////////////////////////////////////////////////////////
        public VisualNetDialogResult ShowDialog(VisualNetDialogType dialogType, int OwnerHwnd = 0)
        {
            _dialogType = dialogType;
            _ownerHwnd = OwnerHwnd;
            FileDialog dlg;
            // Any value other than Save, including an out-of-range integer passed through COM,
            // produces an Open dialog; the overwrite prompt and default extension are applied only
            // to the save dialog.
            if (_dialogType == VisualNetDialogType.Save)
                dlg = new SaveFileDialog { OverwritePrompt = _warnIfFileAlreadyExists, DefaultExt = _defaultExtension };
            else
                dlg = new OpenFileDialog();
            dlg.Filter = _filter;
            dlg.FilterIndex = _filterIndex;
            dlg.FileName = _filename;
            dlg.InitialDirectory = _initialDirectory;
            dlg.Title = _title;
            dlg.CheckFileExists = _checkIfFileExists;
            dlg.CheckPathExists = _checkIfPathExists;
            DialogResult res;
            // Zero means no owner. A nonzero int is widened to IntPtr, so the caller's handle must
            // fit in 32 bits.
            if (_ownerHwnd != 0)
            {
                res = dlg.ShowDialog(new WindowWrapper(new IntPtr(_ownerHwnd)));
            }
            else
                res = dlg.ShowDialog();
            VisualNetDialogResult retVal;
            // Results other than OK and Cancel, such as Abort, map to ErrorUnknown.
            switch (res)
            {
                case DialogResult.OK:
                    // Writing the chosen path and filter back lets a later ShowDialog call start
                    // from the user's last selection.
                    _filename = dlg.FileName;
                    _filterIndex = dlg.FilterIndex;
                    retVal = VisualNetDialogResult.Ok;
                    break;

                case DialogResult.Cancel:
                    retVal = VisualNetDialogResult.Cancel;
                    break;

                default:
                    retVal = VisualNetDialogResult.ErrorUnknown;
                    break;
            }
            dlg.Dispose();
            return retVal;
        }
    }

    /// <summary>
    /// Hidden from COM; it only adapts a raw handle to IWin32Window so ShowDialog can take an owner
    /// window.
    /// </summary>
    [ComVisible(false)]
    class WindowWrapper : IWin32Window
    {
        private IntPtr _hwnd;
        public WindowWrapper(IntPtr handle)
        {
            _hwnd = handle;
        }
        public IntPtr Handle
        {
            get { return _hwnd; }
        }
    }
}
