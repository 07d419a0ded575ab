// A stand-in for the Apitron licensing types that 011 calls: SetLicense keeps nothing and checks nothing.
namespace Apitron.Licensing
{
    public enum LicenseType { Temporary }

    public static class License
    {
        public static void SetLicense(string key, LicenseType type) { }
    }

    public static class RasterizerLicense
    {
        public static void SetLicense(string key, LicenseType type) { }
    }
}
