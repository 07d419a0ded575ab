using Microsoft.Win32;
using System;
using System.Linq;
using System.Text;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.Common;

namespace IXRARIX.CADImportExport
{
    public static class FileHelper
    {
        //https://stackoverflow.com/a/6383028
        //For foreign character support.
        //This helper isn't strict enough for our needs, but will prevent
        //corrupt files being saved.
        public static string RemoveAccents(this string text)
        {
            var builder = new StringBuilder();
            foreach (char c in text.Normalize(NormalizationForm.FormD).ToCharArray())
                if (System.Globalization.CharUnicodeInfo.GetUnicodeCategory(c) != System.Globalization.UnicodeCategory.NonSpacingMark)
                    builder.Append(c);
            return builder.ToString();
        }
    }

    public class ConverterExe
    {
        public static string Location {
            get
            {
                // If either registry value is missing, null concatenates as empty, so the result
                // can be partial or empty. The REALDWG_CONVERTER environment variable, when set, names the converter instead.
                return Environment.GetEnvironmentVariable("REALDWG_CONVERTER") ?? (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Acuity Brands\\Visual Lighting 2020\\RealDWG", "InstallPath", null) + (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Acuity Brands\\Visual Lighting 2020\\RealDWG", "ConverterTool", null);
            }
        }

        public static string GetLocation(string VisualVersion)
        {
            if (Environment.GetEnvironmentVariable("REALDWG_CONVERTER") != null)
                return Environment.GetEnvironmentVariable("REALDWG_CONVERTER");
            string locationFound = "";
            int dotPos = VisualVersion.LastIndexOf(".");
            if (dotPos > 0)
                VisualVersion = VisualVersion.Substring(0, dotPos);
            if (string.IsNullOrEmpty(locationFound))
            {
                // locationFound is always empty at this point, so the versioned key used is
                // always 2.11 and the VisualVersion argument has no effect.
                locationFound = "2.11";
            }

            string[] modifiers = { "Software\\Acuity Brands\\Visual Lighting\\" + locationFound + "\\RealDWG",
                                                     "Software\\Acuity Brands\\Visual Lighting 2020\\RealDWG" };
            foreach (var visualDefaultReg in modifiers)
            {
                // Opens the 32-bit registry view explicitly so the lookup does not depend on the
                // process bitness.
                using (RegistryKey localKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    using (RegistryKey key = localKey.OpenSubKey(visualDefaultReg, false))
                    {
                        if (key != null)
                        {
                            string path = key.GetValue("InstallPath", string.Empty).ToString() + key.GetValue("ConverterTool", string.Empty).ToString();
                            if (!string.IsNullOrEmpty(path))
                                return path;
                        }
                    }
                }
            }
            // An empty string means that neither key gave a path.
            return string.Empty;
        }
    }
}
