/*
 * Panel that keeps its current scroll position when a child control gains focus.
 */
using System.Windows.Forms;
using System.Drawing;

namespace IXRARIX.BaseDesigner.SidePanels
{
    public class PanelNoScroll : Panel
    {
        protected override Point ScrollToControl(Control activeControl)
        {
           return DisplayRectangle.Location;
        }
    }
}
