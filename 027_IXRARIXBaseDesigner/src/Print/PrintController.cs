/*
 * Holds the designer and the current print settings. UpdateSettings replaces the settings and
 * notifies PrintSettingsChanged subscribers, while the virtual preview and print methods draw a
 * bundled resource image unless overridden.
 */
using IXRARIX.Print;
using System.Drawing;
using System.Drawing.Printing;

namespace IXRARIX.BaseDesigner.Print
{
    public class PrintController
    {
        public delegate void PrintSettingsChangedHandler(PrintSettings settings);
        public enum PrintModes
        {
            GDI,
            Rastor
        }

        /// <summary>
        /// The constructor doesn't set this, so it starts as GDI, the enum's zero value.
        /// </summary>
        public PrintModes PrintMode;
        public BaseDesigner designer { get; set; }
        public PrintSettings Settings { get; set; }

        public string PrintErrorMessage { get; set; }

        public event PrintSettingsChangedHandler PrintSettingsChanged;

        public PrintController(BaseDesigner designer)
        {
            this.designer = designer;
            // Gives Settings a default so it is non-null before the first UpdateSettings call.
            this.Settings = new PrintSettings();
        }

        public virtual void UpdateSettings(PrintSettings settings)
        {
            this.Settings = settings;

            if(PrintSettingsChanged != null)
            {
                PrintSettingsChanged(settings);
            }
        }

        public virtual Image GetPreviewImage(SizeF maxSize)
        {
            return Properties.Resources.missing_pieces;
        }

        public virtual void Print(PrintPageEventArgs e)
        {
            Image img = Properties.Resources.missing_pieces;
            // Drawn at (100, 100) in the page's current graphics units.
            e.Graphics.DrawImage(img, new PointF(100, 100));
        }
    }
}
