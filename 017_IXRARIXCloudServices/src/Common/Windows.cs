/*
 * Turns an image into an icon by copying it into a 72 DPI bitmap and wrapping that bitmap's HICON
 * handle.
 */
using System.Drawing;

namespace IXRARIX.CloudServices.Common
{
    public class Windows
    {
        public static Icon SetFormIcon(Image img)
        {
            Bitmap bmpNew = new Bitmap(img);
            bmpNew.SetResolution(72, 72);

            Icon iconFromImage = Icon.FromHandle(bmpNew.GetHicon());
            return iconFromImage;
        }
    }
}
