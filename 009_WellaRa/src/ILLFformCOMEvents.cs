/*
 * Declares the IDispatch event interface that COM clients sink to receive a selected factor.
 */
namespace WellaRa 
{
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILLFformCOMEvents
    {
        [System.Runtime.InteropServices.DispId(2)]
        void FactorSelected(double factor);
    }
}
