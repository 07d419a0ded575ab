using System.Runtime.InteropServices;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    /// <summary>Raised with the licence as encrypted XML.</summary>
    public delegate void LicenseChangedHandler(string EncLicense);

    /// <summary>Raised with the latest version the licence server names.</summary>
    public delegate void NewVersionDetectedHandler(string Version);

    /// <summary>COM event source of LicenseManagerCOMClient.</summary>
    [Guid("4C1E1C2B-6A3E-4B0B-9C55-0D3F1E8A2B71")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComVisible(true)]
    public interface ILicenseManagerCOMClient
    {
        void LicenseChanged(string EncLicense);
        void NewVersionDetected(string Version);
    }

    /// <summary>COM event source of UserLogin_Client.</summary>
    [Guid("8E2B7D4A-1F63-4C8E-A0B9-5D2C6E7F9A13")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComVisible(true)]
    public interface IUserLogin
    {
        void UserChanged(Licenses User);
        void LicenseChanged(License License);
    }
}
