// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// style objects (stored, otherwise ignored), the style manager, renderers, message box,
// toast and tooltip helpers.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>Look of an element; stored only.</summary>
    public class ElementStyle
    {
        public string Name { get; set; }
        public string Class { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public int BackColorGradientAngle { get; set; }
        public eStyleBorderType Border { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor2 { get; set; }
        public Color BorderColorLight { get; set; }
        public Color BorderColorLight2 { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public Color BorderBottomColor { get; set; }
        public int BorderBottomWidth { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public Color BorderLeftColor { get; set; }
        public int BorderLeftWidth { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderRightWidth { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public int BorderTopWidth { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public eStyleTextAlignment TextAlignment { get; set; }
        public eStyleTextAlignment TextLineAlignment { get; set; }
        public Color TextColor { get; set; }
        public Color TextShadowColor { get; set; }
        public Point TextShadowOffset { get; set; }
    }

    /// <summary>A colour given directly or by a colour scheme part.</summary>
    public class ColorEx
    {
        public Color Color { get; set; }
        public eColorSchemePart ColorSchemePart { get; set; }
        public int Alpha { get; set; } = 255;
    }

    /// <summary>Look of a panel (PanelEx.Style); stored only.</summary>
    public class ItemStyle
    {
        public StringAlignment Alignment { get; set; }
        public ColorEx BackColor1 { get; } = new ColorEx();
        public ColorEx BackColor2 { get; } = new ColorEx();
        public ColorEx BorderColor { get; } = new ColorEx();
        public ColorEx ForeColor { get; } = new ColorEx();
        public Image BackgroundImage { get; set; }
        public eBackgroundImagePosition BackgroundImagePosition { get; set; }
        public eBorderType Border { get; set; }
        public eBorderSide BorderSide { get; set; }
        public int CornerDiameter { get; set; }
        public eCornerType CornerType { get; set; }
        public int GradientAngle { get; set; }
    }

    /// <summary>Colours of a bar; stored only.</summary>
    public class ColorScheme
    {
        public Color BarBackground { get; set; }
        public Color BarBackground2 { get; set; }
        public Color CustomizeBackground { get; set; }
        public Color CustomizeBackground2 { get; set; }
        public Color ExplorerBarBackground { get; set; }
        public Color MenuUnusedBackground { get; set; }
        public Color PanelBackground { get; set; }
        public Color PanelBackground2 { get; set; }
    }

    public static class RibbonPredefinedColorSchemes
    {
        /// <summary>Changes the colour table of a form; colours are not drawn here.</summary>
        public static void ChangeOffice2007ColorTable(Control form, Rendering.eOffice2007ColorScheme scheme, Color baseColor) { }
    }

    public class StyleManager : Component
    {
        public StyleManager() { }
        public StyleManager(IContainer container) { container?.Add(this); }
        public Color ManagerColorTint { get; set; }
        /// <summary>
        /// Setting ManagerStyle or ManagerColorTint only stores the value in this stub, while the
        /// DotNetBar StyleManager restyles the application's controls when they change.
        /// </summary>
        public eStyle ManagerStyle { get; set; }
        public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
    }

    public class SuperTooltip : Component
    {
        public SuperTooltip() { }
        public SuperTooltip(IContainer container) { container?.Add(this); }
        public SuperTooltipInfo DefaultTooltipSettings { get; set; }
        public string LicenseKey { get; set; }
    }

    public class SuperTooltipInfo { }

    /// <summary>Shows a real message box.</summary>
    public static class MessageBoxEx
    {
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(text, caption, buttons);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => MessageBox.Show(owner, text, caption, buttons, icon, defaultButton);
    }

    /// <summary>A short note shown over a control; here a label that hides itself after the timeout.</summary>
    public static class ToastNotification
    {
        public static Color ToastBackColor { get; set; } = Color.FromArgb(47, 105, 200);
        public static Color CustomGlowColor { get; set; }
        /// <summary>
        /// The image, glow colour and position arguments are ignored here: the note always sits 10
        /// pixels in from the right edge, centred vertically, whereas DotNetBar places its toast
        /// according to the position argument.
        /// </summary>
        public static void Show(Control parent, string message, Image image, int timeoutInterval, eToastGlowColor glowColor, eToastPosition position)
        {
            if (parent == null || parent.IsDisposed) return;
            var l = new Label { Text = message, AutoSize = true, BackColor = ToastBackColor, ForeColor = Color.White, Padding = new Padding(8) };
            parent.Controls.Add(l);
            l.Location = new Point(Math.Max(0, parent.ClientSize.Width - l.PreferredWidth - 10), Math.Max(0, (parent.ClientSize.Height - l.PreferredHeight) / 2));
            l.BringToFront();
            var t = new Timer { Interval = Math.Max(1, timeoutInterval) };
            t.Tick += (s, e) => { t.Dispose(); l.Dispose(); };
            t.Start();
        }
    }
}

namespace DevComponents.DotNetBar.Rendering
{
    public enum eOffice2007ColorScheme { Blue, Black, Silver, VistaGlass }
    public enum eOffice2010ColorScheme { Silver, Blue, Black }

    public class BaseRenderer { }
    public class Office2007Renderer : BaseRenderer
    {
        public Office2007ColorTable ColorTable { get; set; } = new Office2007ColorTable();
    }
    public static class GlobalManager
    {
        public static BaseRenderer Renderer { get; set; } = new Office2007Renderer();
    }

    /// <summary>Colours of the renderer; stored only.</summary>
    public class Office2007ColorTable
    {
        public Office2007ColorTable() { }
        public eOffice2007ColorScheme InitialColorScheme { get; set; }
        public Office2007BarColorTable Bar { get; } = new Office2007BarColorTable();
        public Office2007WarningBoxColorTable WarningBox { get; } = new Office2007WarningBoxColorTable();
    }
    public class Office2007WarningBoxColorTable
    {
        public System.Drawing.Color BackColor { get; set; }
        public System.Drawing.Color WarningBackColor1 { get; set; }
        public System.Drawing.Color WarningBackColor2 { get; set; }
        public System.Drawing.Color WarningBorderColor { get; set; }
        public System.Drawing.Color YellowWarningBackColor1 { get; set; }
        public System.Drawing.Color YellowWarningBackColor2 { get; set; }
        public System.Drawing.Color YellowWarningBorderColor { get; set; }
    }
    public class Office2010ColorTable : Office2007ColorTable
    {
        /// <summary>
        /// The scheme argument is ignored here, so the table keeps default colours, unlike
        /// DotNetBar, which fills the table for the given scheme.
        /// </summary>
        public Office2010ColorTable(eOffice2010ColorScheme scheme) { }
    }
    public class Office2007BarColorTable
    {
        public LinearGradientColorTable ToolbarTopBackground { get; } = new LinearGradientColorTable();
        public LinearGradientColorTable ToolbarBottomBackground { get; } = new LinearGradientColorTable();
        public System.Drawing.Color StatusBarTopBorder { get; set; }
        public System.Drawing.Color StatusBarTopBorderLight { get; set; }
    }
    public class LinearGradientColorTable
    {
        public System.Drawing.Color Start { get; set; }
        public System.Drawing.Color End { get; set; }
    }
}

namespace DevComponents.DotNetBar.Metro
{
    public class MetroForm : System.Windows.Forms.Form { }
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
    public struct MetroColorGeneratorParameters
    {
        /// <summary>
        /// Both colours are discarded by this stub, whereas the DotNetBar struct keeps them as its
        /// canvas and base colours.
        /// </summary>
        public MetroColorGeneratorParameters(System.Drawing.Color canvasColor, System.Drawing.Color baseColor) { }
    }
}
