/*
 * Opens a form for a caller's window handle and relays each factor the form reports to COM event
 * sinks.
 */
using System;

namespace WellaRa 
{
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(ILLFformCOMEvents), typeof(ILLFformCOM))]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class LLFformCOM : ILLFformCOM
    {
        public delegate void OnFactorSelectHandler(double Factor);
        public event OnFactorSelectHandler FactorSelected;

        public double ShowForm(IntPtr handle)
        {
            LightLossFactorForm.frmMain newForm = new LightLossFactorForm.frmMain();
            // Each call builds a new form and wires it to this object.
            newForm.FactorSelected += new LightLossFactorForm.frmMain.OnFactorSelect(FactorSelectedRepeater);
            return newForm.ShowLightLossDialog(handle);
        }

        public void FactorSelectedRepeater(double factor)
        {
            // With no subscriber attached, the factor is dropped.
            if (this.FactorSelected != null)
            {
                this.FactorSelected(factor);
            }
        }
    }
}
