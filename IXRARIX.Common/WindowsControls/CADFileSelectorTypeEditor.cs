/*
 * Gives a property grid a button for a string property: because GetEditStyle answers Modal, the
 * grid calls EditValue, which opens a file dialog that lists only .dwg and .dxf files and starts
 * at the current value.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace IXRARIX.Common.WindowsControls
{
    /// <summary>
    /// Property grid editor that picks a CAD drawing (DWG/DXF) and gives its file name.
    /// </summary>
    public class CADFileSelectorTypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.Modal;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = "CAD Files (*.dwg;*.dxf)|*.dwg;*.dxf";
                // A value that is not a string becomes null here.
                dlg.FileName = value as string;
                // Cancel returns the incoming value unchanged, so closing the dialog never clears
                // the property.
                return dlg.ShowDialog() == DialogResult.OK ? dlg.FileName : value;
            }
        }
    }
}
