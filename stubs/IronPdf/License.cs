// A stand-in for IronPdf's License class: it keeps the key it is given and checks nothing.
namespace IronPdf
{
    public static class License
    {
        public static string LicenseKey { get; set; }

        // No key is checked here, so none is reported valid.
        public static bool IsLicensed { get { return false; } }

        public static bool IsValidLicense(string licenseKey) { return false; }
    }
}
