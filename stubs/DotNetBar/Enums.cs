// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// the enumerations the callers name (only the values they use, plus a default first value).
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eBackgroundImagePosition { Stretch, Center, Tile }
    public enum eBarType { Toolbar, StatusBar }
    public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8 }
    public enum eBorderType { None, SingleLine, Bump, DashDot, Etched, RaisedInner }
    public enum eButtonColor { Orange, Blue, BlueOrb, BlueWithBackground, Flat, Magenta, Office2007WithBackground, OrangeWithBackground }
    public enum eButtonStyle { Default, ImageAndText, TextOnlyAlways }
    public enum eButtonTextAlignment { Center, Left, Right }
    public enum eCheckBoxStyle { CheckBox, RadioButton }
    public enum eCircularProgressType { Line, Dot, Donut }
    public enum eColorSchemePart { None, BarBackground, Custom, ItemPressedBackground, ItemPressedBorder, ItemPressedText, ItemText, PanelBackground, PanelBorder, PanelText }
    public enum eCornerType { Inherit, Square, Rounded, Rectangular }
    public enum eDesignMarkerOrientation { Horizontal, Vertical }
    public enum eItemDock { Left, Right, Top, Bottom, Fill }
    public enum eDockSide { None, Left, Right, Top, Bottom, Document }
    public enum eDotNetBarStyle { OfficeXP, Office2003, VS2005, Office2007, Office2010, Windows7, Metro, OfficeMobile2014, StyleManagerControlled, OfficeThemed }
    public enum eGrabHandleStyle { None, Caption }
    public enum eHorizontalItemsAlignment { Left, Center, Right }
    public enum eHotTrackingStyle { Default, Image }
    public enum eImagePosition { Left, Top, Right, Bottom }
    public enum eItemAlignment { Near, Center, Far }
    public enum eLayoutType { Toolbar, DockContainer }
    public enum eMenuVisibility { VisibleAlways, VisibleIfRecentlyUsed }
    public enum eOrientation { Horizontal, Vertical }
    public enum ePopupSide { Default, Bottom, Right }
    public enum ePopupType { Menu, ToolBar }
    public enum ePropertySort { Alphabetical, Categorized }
    public enum eRenderMode { Global, Custom }
    public enum eRibbonTabGroupColor { Default, Orange }
    public enum eStyle { Office2007Blue, OfficeMobile2014 }
    public enum eStyleBackgroundImage { Default, Tile, BottomRight }
    public enum eStyleBorderType { None, Solid, Dash }
    public enum eStyleTextAlignment { Near, Center, Far }
    public enum eSuperTabStyle { Office2007, Office2010BackstageBlue }
    public enum eTabStripAlignment { Top, Bottom, Left, Right }
    public enum eToastGlowColor { Blue, Custom }
    public enum eToastPosition { MiddleCenter, MiddleRight }
    public enum eVerticalItemsAlignment { Top, Middle, Bottom }

    /// <summary>Shortcut keys; each value is its key combination.</summary>
    public enum eShortcut
    {
        None = 0,
        CtrlA = Keys.Control | Keys.A, CtrlC = Keys.Control | Keys.C, CtrlL = Keys.Control | Keys.L, CtrlO = Keys.Control | Keys.O,
        CtrlP = Keys.Control | Keys.P, CtrlQ = Keys.Control | Keys.Q, CtrlR = Keys.Control | Keys.R, CtrlS = Keys.Control | Keys.S,
        CtrlV = Keys.Control | Keys.V, CtrlX = Keys.Control | Keys.X, CtrlY = Keys.Control | Keys.Y, CtrlZ = Keys.Control | Keys.Z,
        Del = Keys.Delete, Ins = Keys.Insert, F1 = Keys.F1, F2 = Keys.F2,
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public enum eWarningBoxColorScheme { Default, Yellow, Red, Green, Custom }
}

namespace DevComponents.Editors
{
    public enum eHorizontalAlignment { Left, Center, Right }
}
