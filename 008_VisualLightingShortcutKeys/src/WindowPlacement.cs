/*
 * Saves a window's placement as XML in the user setting WindowPlacement and restores it later.
 * Saving reads the native placement and serializes it. Restoring deserializes it but keeps only
 * the normal-position width and height, then sizes the window within the screen's working area and
 * centres it, scaling by the DPI factor.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Interop;
using System.Xml;
using System.Xml.Serialization;
using Brushes = System.Windows.Media.Brushes;
using Color = System.Drawing.Color;

namespace VisualLightingShortcutKeys
{
    public static class WindowPlacement
    {
        // Save and restore window placement, size etc.
        #region Window placement save/restore

        [DllImport("user32.dll", SetLastError = true)]
        private static extern bool GetWindowPlacement(IntPtr hWnd, ref WINDOWPLACEMENT lpwndpl);

        /// <summary>
        /// Save and restore share these, so the XML written by GetPlacement is read back with the
        /// same serializer and encoding.
        /// </summary>
        private static readonly UTF8Encoding encoding = new UTF8Encoding();
        private static readonly XmlSerializer serializer = new XmlSerializer(typeof(WINDOWPLACEMENT));

        /// <summary>
        /// Reads the placement from the window's native handle, and Save writes the setting to user
        /// settings immediately.
        /// </summary>
        public static void SavePlacement(this Window window)
        {
            Properties.Settings.Default.WindowPlacement = window.GetPlacement();
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// An empty setting, which is the default value, leaves both sizes at -1 so default sizing
        /// is used.
        /// </summary>
        public static void RestorePlacement(this Window window)
        {
            string placement = Properties.Settings.Default.WindowPlacement;
            window.SetPlacement(placement);
        }

        /// <summary>
        /// Any failure while parsing is swallowed and leaves the sizes at -1, so a corrupt setting
        /// falls back to default sizing instead of throwing. The saved position is not reused, and
        /// the window is always centred.
        /// </summary>
        private static void SetPlacement(this Window window, string placementXml)
        {
            int windowWidth = -1;
            int windowHeight = -1;

            try
            {
                //set paremeters if they exist
                if (!string.IsNullOrEmpty(placementXml))
                {
                    WINDOWPLACEMENT placement;
                    //encode
                    using (var memoryStream = new MemoryStream(encoding.GetBytes(placementXml)))
                    {
                        placement = (WINDOWPLACEMENT)serializer.Deserialize(memoryStream);
                    }
                    //recover size parameters
                    windowHeight = placement.normalPosition.Bottom - placement.normalPosition.Top;
                    // Sizes come from the normal (restored) rectangle; for example, Left 100 and
                    // Right 900 give a width of 800.
                    windowWidth = placement.normalPosition.Right - placement.normalPosition.Left;

                }
            }
            catch
            {
            }
            //center window, adjusting for init sizes
            SetWindowPlacement_CenterDpiAware(window, windowHeight, windowWidth);
        }

        private static string GetPlacement(this Window window)
        {
            IntPtr hwnd = new WindowInteropHelper(window).Handle;
            WINDOWPLACEMENT windowPlacement = new WINDOWPLACEMENT();
            // GetWindowPlacement expects length to hold the structure size before the call.
            windowPlacement.length = Marshal.SizeOf(typeof(WINDOWPLACEMENT));
            GetWindowPlacement(hwnd, ref windowPlacement);
            using (var memoryStream = new MemoryStream())
            {
                using (var xmlTextWriter = new XmlTextWriter(memoryStream, Encoding.UTF8))
                {
                    serializer.Serialize(xmlTextWriter, windowPlacement);
                    byte[] xmlBytes = memoryStream.ToArray();
                    return encoding.GetString(xmlBytes);
                }
            }
        }
        #endregion
        // This method calculates and sets the window position and size, centering it and accounting for init sizes and DPI scaling
        // this version of the method is DPI aware, accounting for different screen densisties
        private static void SetWindowPlacement_CenterDpiAware(Window window, int windowHeight = -1, int windowWidth = -1)
        {
            
            // The screen is chosen from the window's handle, so a window on a second monitor is
            // sized and centred on that monitor's working area.
            var windowScreen = System.Windows.Forms.Screen.FromHandle(new WindowInteropHelper(window).Handle);

            // determine DPI scale factor
            var source = PresentationSource.FromVisual(window);
            // TransformFromDevice.M11 converts device pixels to WPF units. At 150% scaling it is
            // about 0.667, so a 1920-pixel working area becomes 1280 units. Without a presentation
            // source the factor is 1.
            double dpiFactor = source != null && source.CompositionTarget != null
                ? source.CompositionTarget.TransformFromDevice.M11
                : 1;

            Rectangle workingArea = windowScreen.WorkingArea;

            // The default height is half the working-area height, and the default width is the
            // window's current Width.
            if (windowHeight == -1) windowHeight = (int)(workingArea.Height * 0.5);
            if (windowWidth == -1) windowWidth = (int)window.Width;

            //calculate DPI-aware values
            int availableScreenWidth = (int)System.Math.Floor(workingArea.Width * dpiFactor);
            int availableScreenHeight = (int)System.Math.Floor(workingArea.Height * dpiFactor);
            double screenLeft = workingArea.Left * dpiFactor;
            double screenTop = workingArea.Top * dpiFactor;
            int dpiAwareWindowWidth = (int)System.Math.Floor(windowWidth * dpiFactor);
            int dpiAwareWindowHeight = (int)System.Math.Floor(windowHeight * dpiFactor);
            int dpiAwareMinWindowWidth = (int)(window.MinWidth * dpiFactor);
            int dpiAwareMinWindowHeight = (int)(window.MinHeight * dpiFactor);

            // The width is clamped to the minimum first and to the working area second; 1400 with
            // a minimum of 600 and 1280 available gives 1280.
            double finalWindowWidth = dpiAwareWindowWidth.BoundInteger( dpiAwareMinWindowWidth, availableScreenWidth);

            double finalWindowHeight = dpiAwareWindowHeight.BoundInteger(dpiAwareMinWindowHeight, availableScreenHeight);

            window.Width = finalWindowWidth;
            window.Height = finalWindowHeight;

            // Centring uses the final clamped width and height. Example:
            // available 1280, window 800, left edge 0 gives Left 240.
            window.Left = (availableScreenWidth - finalWindowWidth) / 2 + screenLeft;
            // Vertical centring works the same way: available 900, height 600 and top 0 give Top
            // 150.
            window.Top = (availableScreenHeight - finalWindowHeight) / 2 + screenTop;

        }
        // helper function for rounding value to inclusive range
        public static int BoundInteger(this int value, int inclusiveMinimum, int inclusiveMaximum)
        {
            // When the minimum exceeds the maximum, values below the minimum return it and values
            // above return the maximum; with range 500..400, 450 maps to 500 and 600 to 400.
            if (value < inclusiveMinimum) { return inclusiveMinimum; }
            if (value > inclusiveMaximum) { return inclusiveMaximum; }
            return value;
        }


    }
}
