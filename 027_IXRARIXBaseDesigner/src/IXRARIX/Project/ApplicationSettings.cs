/*
 * Holds the application's saved preferences and applies theme colors to WinForms and DotNetBar
 * controls. The preferences cover window geometry, folders, selection and snap options, per-user
 * display options, product-picker state, print defaults, key bindings and recent lists. The
 * constructor fills every section with defaults. Open then overlays values read from an XML
 * settings file, and Save writes them back under the same element names, so a name changed in one
 * method must change in the other. User identity fields pass through BaseEncrytion, while colors,
 * flags and enum values are stored as plain node values. The theming methods read the theme color
 * properties at call time, and ThemeAllControls walks a control tree, handing each control to a
 * matching ThemeControl overload.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Xml;
using System.IO;
using System.ComponentModel;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.Print;
using IXRARIX.Common;
using IXRARIX.Common.WindowsControls;
using Shortcut = IXRARIX.BaseDesigner.Commands.Shortcut;

namespace IXRARIX.Project
{
    [Serializable]
    public class ApplicationSettings
    {
        /// <summary>
        /// Per-user options edited through a property grid. DisplayName and Category set how each
        /// property is labelled and grouped there, and Browsable(false) keeps a property out of the
        /// grid while it still takes part in Save and Open.
        /// </summary>
        public class UserSettingsSection
        {
            /// <summary>
            /// Save writes these as their integer values and Open casts the integer back, so the
            /// member order here is part of the file format: Off=0, Low=1, Medium=2, High=3.
            /// </summary>
            public enum AntiAliases { Off, Low, Medium, High };
            /// <summary>
            /// Stored as an integer like AntiAliases (None=0, Dots=1, Lines=2), so reordering
            /// members changes how existing files load.
            /// </summary>
            public enum GridStyle { None, Dots, Lines }
            /// <summary>
            /// Stored as an integer (Light=0, Dark=1). ThemeControl(LinkLabel) branches on Dark.
            /// </summary>
            public enum Themes { Light, Dark }


            [Browsable(false)]
            [DisplayName("User Name"), Category("User"), Description("")]
            public string UserName { get; set; }

            [Browsable(false)]
            [DisplayName("User Name"), Category("User"), Description("")]
            public string NetworkUserName { get; set; }

            [Browsable(false)]
            [DisplayName("User ID"), Category("User"), Description("")]
            public int VisualUserID { get; set; }

            [Browsable(false)]
            [DisplayName("Agency Number"), Category("User"), Description("")]
            public string AgencyNumber { get; set; }

            [Browsable(false)]
            [DisplayName("Agency Name"), Category("User"), Description("")]
            public string AgencyName { get; set; }

            [DisplayName("Enable Debug Mode"), Category("Advanced"), Description("")]
            public bool DebugEnabled { get; set; }

            [Browsable(false), DisplayName("Enable Logging"), Category("Advanced"), Description("")]
            public bool LoggingEnabled { get; set; }

            [DisplayName("Layout Back Color"), Category("Designer"), Description("")]
            public Color DesignerBackColor { get; set; }

            [DisplayName("Layout Grid Color"), Category("Designer"), Description("")]
            public Color DesignerGridColor { get; set; }

            [DisplayName("Layout Grid Style"), Category("Designer"), Description("Display a grid style underlay")]
            public GridStyle DesignerGridStyle { get; set; }

            [DisplayName("AntiAlias Level"), Category("Advanced"), Description("")]
            public AntiAliases AntiAlias { get; set; }

            [DisplayName("Print Back Color"), Category("Designer"), Description("")]
            public Color PrintBackColor { get; set; }

            [DisplayName("Riser Back Color"), Category("Designer"), Description("")]
            public Color RiserBackColor { get; set; }

            [DisplayName("Colored Origins"), Category("Designer"), Description("")]
            public bool ShowColoredOrigins { get; set; }

            [DisplayName("Show Designer Tabs"), Category("Designer"), Description("Show Open Tabs at the top of designs")]
            public bool ShowTabWell { get; set; }

            [DisplayName("Enable Selection Glow"), Category("Selection"), Description("")]
            public bool EnableSelectionGlow { get; set; }

            [DisplayName("Selection Color"), Category("Selection"), Description("")]
            public Color SelectionColor { get; set; }

            [DisplayName("Highlight Color"), Category("Selection"), Description("")]
            public Color HighlightColor { get; set; }

            [DisplayName("Favorite Labels"), Category("Designer"), Description("")]
            [Browsable(false)]
            public bool FavoriteLabels { get; set; }

            [DisplayName("Click n drag all types"), Category("Designer"), Description("")]
            [Browsable(false)]
            public bool ClickDragAll { get; set; } = true;

            /// <summary>
            /// Defaults to true here, and the constructor sets it to true again. Open may force it
            /// back to true depending on HideUniqueIdsDefaultChanged.
            /// </summary>
            [DisplayName("Hide UIDs In Riser"), Category("Designer"), Description("")]
            public bool HideUniqueIds { get; set; } = true;
            /// <summary>
            /// A public field rather than a property, so it carries no grid attributes of its own.
            /// It is saved and loaded alongside HideUniqueIds. Open's check needs both values: when
            /// both load as false, both are set to true.
            /// </summary>
            [Browsable(false)]
            public bool HideUniqueIdsDefaultChanged; // Hide the 'Hide UIDs In Riser' change

            [DisplayName("Dynamic Wire Arc Height"), Category("Designer"), Description("")]
            public bool DynamicWireHeight { get; set; }

            /// <summary>
            /// Backing field for DefaultWireHeight. It starts at 3 so the property has a positive
            /// value before any setter runs.
            /// </summary>
            private double _defaultwireheight = 3;
            /// <summary>
            /// The setter ignores zero and negative values and keeps the previous height. For
            /// example, a 0 read from a settings file leaves 3 in place, while 4.5 is stored.
            /// </summary>
            [DisplayName("Default Wire Arc Height"), Category("Designer"), Description("")]
            public double DefaultWireHeight { get { return _defaultwireheight; } set { if (value > 0) _defaultwireheight = value; } }

            [DisplayName("Coordinate Snap Spacing"), Category("Snap"), Description("")]
            public double CoordSnapSpacing { get; set; }

            [DisplayName("Coordinate Snap"), Category("Snap"), Description("")]
            public bool CoordSnap { get; set; }

            /// <summary>
            /// Plain backing field with no validation, so any Themes value, including an
            /// out-of-range cast from Open, is kept as given.
            /// </summary>
            private Themes _theme;
            [DisplayName("Theme"), Category("Application"), Description("")]
            public Themes Theme
            {
                get { return (_theme);}
                set
                {
                    _theme = value;
                }
            }
            [Browsable(false)]
            private string _TitleblockLogo = "";

            /// <summary>
            /// Setting a new path also clears TitleblockLogoSymbol, so the cached entity array no
            /// longer belongs to a different file.
            /// </summary>
            [Browsable(false)]
            public string TitleblockLogo
            {
                get { return (_TitleblockLogo); }
                set { _TitleblockLogo = value; TitleblockLogoSymbol = null; }
            }

            /// <summary>
            /// Cache of entities for the logo. Both the TitleblockLogo setter and the
            /// TitleblockLogoName setter reset it to null whenever the path changes.
            /// </summary>
            [Browsable(false)]
            public Entity[] TitleblockLogoSymbol { get; set; }

            [Browsable(false)]
            private string _DefaultTitleblockLogo = "";

            /// <summary>
            /// The path Save persists as "titleblocklogo". Open sets it equal to TitleblockLogo
            /// after loading, and the TitleblockLogoName setter updates both together.
            /// </summary>
            [Browsable(false)]
            public string DefaultTitleblockLogo
            {
                get { return (_DefaultTitleblockLogo); }
                set { _DefaultTitleblockLogo = value; }
            }

            /// <summary>
            /// Grid-facing view of the logo. It shows only the file name, but assigning a path
            /// imports the file into a fixed user templates folder. The CADFileSelectorTypeEditor
            /// attribute supplies the picker the grid opens.
            /// </summary>
            [DisplayName("Titleblock Logo"), Category("Print"), Description("Apply a CAD logo to the print titleblock"), Editor(typeof(CADFileSelectorTypeEditor), typeof(UITypeEditor))]
            public string TitleblockLogoName
            { 
                get { 

                    // Path.GetFileName strips the folder, so "C:\Logos\Mark.dwg" displays as
                    // "Mark.dwg". An empty path displays as empty.
                    return(Path.GetFileName(_TitleblockLogo));
                }
                set
                {
                    // Only an existing file whose name ends in ".dwg" in any letter case is
                    // accepted. Any other value is ignored silently and the current logo stays.
                    if(File.Exists(value) && value.ToLower().EndsWith(".dwg"))
                    {
                        // The copy keeps the source file name, so two logos with the same name
                        // from different folders land on the same target file.
                        string targetPath = @"C:\ProgramData\Visual Controls 2020\Templates\User\" + Path.GetFileName(value);

                        // Passing true overwrites an existing file of that name. If the copy
                        // throws, for example because the target folder is absent, the exception
                        // leaves this setter before any of the three fields below change.
                        File.Copy(value, targetPath, true);

                        // Assigns the field directly rather than through TitleblockLogo, so the
                        // cache is cleared explicitly here.
                        TitleblockLogoSymbol = null;
                        _TitleblockLogo = targetPath;
                        _DefaultTitleblockLogo = targetPath;
                    }
                }
            }

            /// <summary>
            /// Minutes between autosaves. The setter turns anything below 0.1 into 2.5, so 0 or
            /// 0.05 becomes 2.5, while 0.1 and 10 are kept as given.
            /// </summary>
            [DisplayName("Autosave Interval"), Category("Advanced"), Description("Set time between autosaves in minutes")]
            public double AutosaveInterval
            {
                get { return (_AutosaveInterval); }
                set
                {
                    if(value < 0.1)
                        value = 2.5;
                    _AutosaveInterval = value;
                }
            }
            /// <summary>
            /// Starts at 2.5 so the property already holds the same fallback value its setter
            /// applies.
            /// </summary>
            private double _AutosaveInterval = 2.5;
        }

        /// <summary>
        /// State of the product picker. Only LastBrand, LastProductType, LastSeries and
        /// SelectedOnly are read back by Open. ListViewmode and SearchMode are not written by Save.
        /// </summary>
        public class ProductSelection
        {
            /// <summary>
            /// Starts as "NL", and Open uses the same text as its fallback when the node is absent.
            /// </summary>
            public string LastBrand = "NL";
            public string LastProductType;
            public int LastSeries;
            public bool SelectedOnly = false;
            public int ListViewmode = 0;
            public int SearchMode = 0;
        }

        /// <summary>
        /// Licensing and update status held in ActivationState. Save and Open do not write or read
        /// any of these fields, so their values last only for the running session.
        /// </summary>
        public class Activation
        {
            public string NetworkUserID;
            public string DeviceName;
            public string DeviceMAC;
            public string LicenseNumber;
            public string SerialNumber;
            public string ProductName;
            public string ProductInternalName;
            public string ProductVersion;
            public string UpdateVersion;
            public string UpdateURL;
            public bool UpdatesAvailable;
            public licenseResults Result;
        }

        /// <summary>
        /// The explicit numbers fix each result's integer value, for example OK=1 and NotFound=7,
        /// regardless of member order.
        /// </summary>
        public enum licenseResults
        {
            Invalid = 0,
            OK = 1,
            Waiting = 2,
            InUse = 3,
            Expired = 4,
            Denied = 5,
            NoConnection = 6,
            NotFound = 7
        }

        /// <summary>
        /// Used only by Open to report a failed load through HandleError.
        /// </summary>
        private AppUIController UI;
        /// <summary>
        /// Builds a complete default configuration so Save can run before any Open. Every
        /// collection and nested section it creates is walked by Save without null checks.
        /// parentForm is dereferenced to read the screen DPI, so it must not be null.
        /// </summary>
        public ApplicationSettings(Form parentForm, AppUIController ui)
        {
            UI = ui;

            // A fresh controller. Open's key-binding step only updates shortcuts already present
            // in ShortCuts.Shortcuts, so the available commands come from this object rather than
            // from the file.
            ShortCuts = new BaseShortcutController();
            ActivationState = new Activation();
            ProdSelection = new ProductSelection();

            // Created before the User.* assignments below, which would otherwise dereference null.
            User = new UserSettingsSection();
            DefaultPrintSettings = new PrintSettings();
            RecentFiles = new List<string>();
            RecentPlaces = new List<string>();

            //Default filtering
            SelectionFilter = new EntityManager.SelectionFilter[] {
                   EntityManager.SelectionFilter.Connections,
                   EntityManager.SelectionFilter.Products,
                   EntityManager.SelectionFilter.Rooms,
                   EntityManager.SelectionFilter.Background,
                   EntityManager.SelectionFilter.Images
            };

            //Set default object snap types
            ObjectSnapSettings = new EntityManager.ObjectSnap[] { };

            // Object snapping starts off with an empty snap list, while selection filtering starts
            // on with the five filters listed above.
            UseObjectSnap = false;
            UseSelectionFilters = true;
            GridSnapIncrement = 0.1;

            // User Settings
            User.RiserBackColor = Color.White;
            // RGB 128,128,128 is a mid grey, which differs from the white used for the designer
            // and riser backgrounds.
            User.PrintBackColor = Color.FromArgb(128, 128, 128);
            User.DesignerBackColor = Color.White;
            User.DesignerGridColor = Color.Gainsboro;
            User.DesignerGridStyle = UserSettingsSection.GridStyle.Lines;
            User.AntiAlias = UserSettingsSection.AntiAliases.Medium;
            User.ShowColoredOrigins = true;
            User.FavoriteLabels = true;
            User.SelectionColor = Color.Red;
            User.HighlightColor = Color.Orange;
            User.EnableSelectionGlow = true;
            User.CoordSnap = true;
            User.CoordSnapSpacing = 1.0;

            // Fallback of 1 that stands only until the next statement replaces it with the
            // horizontal DPI reported by a Graphics object for the form.
            DPI = 1f;
            // CreateGraphics needs the form's window handle, and the using block disposes the
            // Graphics object as soon as DpiX has been read.
            using (Graphics screenReference = parentForm.CreateGraphics())
            {
                this.DPI = screenReference.DpiX;
            }

            // Starts from the Windows login name. Open replaces it with the stored name when a
            // settings file loads.
            User.UserName = Environment.UserName;
            User.UserName = Environment.UserName;
            User.AgencyName = "Contoso Systems";
            User.AgencyNumber = "100";

            // General Settings
            WindowLeft = 50;
            // Stored as the integer value of FormWindowState, so Maximized becomes 2 in the saved
            // file. The left, top, width and height values still give the window's size when it is
            // not maximized.
            WindowState = (int)FormWindowState.Maximized;
            WindowTop = 50;
            WindowWidth = 1000;
            WindowHeight = 800;
            SyncTitleBlocks = true;
            User.ShowTabWell = true;
            // Both flags start true, so a fresh configuration hides UIDs, and Open's forcing rule
            // does not apply to files saved from it.
            User.HideUniqueIds = true;
            User.HideUniqueIdsDefaultChanged = true;
            // Command properties keyed first by one string and then by another. Save and Open do
            // not persist this dictionary.
            SavedCommandProps = new Dictionary<string, Dictionary<string, object>>();

        }

            ///
            /// General Settings
            /// 

            //Window
            public int WindowState { get; set; }
            public int WindowLeft { get; set; }
            public int WindowTop { get; set; }
            public int WindowWidth { get; set; }
            public int WindowHeight { get; set; }
            public int SideBarWidthLeft { get; set; }
            public int SideBarWidthRight { get; set; }

            //Folders
            public string LastFolderBrowsed { get; set; }
            public string LastProjectFolder { get; set; }
            public string LastProjectFile { get; set; }

            /// <summary>
            /// Saved and loaded as "synctitleblocks". It defaults to true in the constructor.
            /// </summary>
            public bool SyncTitleBlocks { get; set; }

            public string DefaultPrintTemplate { get; set; }

            /// <summary>
            /// Save iterates ShortCuts.Shortcuts, so this must not be set to null before saving.
            /// </summary>
            public BaseShortcutController ShortCuts { get; set; }

            public Activation ActivationState { get; set; }

            public ProductSelection ProdSelection { get; set; }



            /// <summary>
            /// Serialized as a whole by its own ToXMLNode and restored by FromXMLNode from the
            /// "printsettings" child.
            /// </summary>
            public PrintSettings DefaultPrintSettings { get; set; }

            ///
            /// User Settings
            /// 
            public UserSettingsSection User { get; set; }

            /// <summary>
            /// Open appends entries to these lists without clearing them, so loading twice into the
            /// same instance repeats entries. Save skips null and empty strings.
            /// </summary>
            public List<string> RecentPlaces { get; set; }
            public List<string> RecentFiles { get; set; }

            public bool UseSelectionFilters { get; set; }
            public bool UseObjectSnap { get; set; }
            public double GridSnapIncrement { get; set; }

            /// <summary>
            /// Save iterates both arrays, so they must not be null. Open rebuilds them from the
            /// file and replaces them only when all entries parse.
            /// </summary>
            public EntityManager.SelectionFilter[] SelectionFilter { get; set; }
            public EntityManager.ObjectSnap[] ObjectSnapSettings { get; set; }

            /// <summary>
            /// Not part of the XML file. Values live only in memory for the session.
            /// </summary>
            public Dictionary<string, Dictionary<string, object>> SavedCommandProps { get; set; }

            ///
            /// Theme settings
            /// 
            public Color PanelBackground { get; set; }
            /// <summary>
            /// Theme colors read by the ThemeControl overloads when those methods run. The shown
            /// code gives them no values, so controls themed before these are set receive default
            /// Color values.
            /// </summary>
            public Color TexboxBackground { get; set; }
            public Color BorderColor { get; set; }
            public Color FontColor { get; set; }
            public Color AtlernateFontColor { get; set; }
            public Color AccentColor { get; set; }
            public Color BackGroundColor { get; set; }

            /// <summary>
            /// The setter is private, so DPI changes only in the constructor. Save writes it, but
            /// Open does not read it back.
            /// </summary>
            public float DPI { get; private set; }

            public Cursor DefaultCursor { get; set; }

            /// <summary>
            /// Builds the whole settings document in memory and then writes it to fileName,
            /// replacing any existing file. Element names written here are the ones Open looks up,
            /// and every collection iterated here must be non-null.
            /// </summary>
            public void Save(string fileName)
            {
                XmlDocument xmlDoc = new XmlDocument();
                // Starting from a parsed string gives the XML declaration and a single <settings>
                // root, which Open finds with "//settings".
                xmlDoc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\" ?><settings></settings>");

                XmlElement rootElement = (XmlElement)xmlDoc.SelectSingleNode("/settings");

                //General
                XmlElement generalNode = xmlDoc.CreateElement("general");
                generalNode.ToNode(xmlDoc, "windowstate", WindowState.ToString());
                generalNode.ToNode(xmlDoc, "windowtop", WindowTop.ToString());
                generalNode.ToNode(xmlDoc, "windowleft", WindowLeft.ToString());
                generalNode.ToNode(xmlDoc, "windowwidth", WindowWidth.ToString());
                generalNode.ToNode(xmlDoc, "windowheight", WindowHeight.ToString());
                // Numbers are converted with ToString() and so follow the current culture's number
                // format. Open reads them back through GetDoubleFromChildNode and
                // GetIntFromChildNode.
                generalNode.ToNode(xmlDoc, "dpi", DPI.ToString());
                generalNode.ToNode(xmlDoc, "sidebarwidthleft", SideBarWidthLeft.ToString());
                generalNode.ToNode(xmlDoc, "sidebarwidthright", SideBarWidthRight.ToString());
                generalNode.ToNode(xmlDoc, "lastfolderbrowsed", LastFolderBrowsed);
                generalNode.ToNode(xmlDoc, "lastprojectfolder", LastProjectFolder);
                generalNode.ToNode(xmlDoc, "lastprojectfile", LastProjectFile);
                generalNode.ToNode(xmlDoc, "defaultprinttemplate", DefaultPrintTemplate);
                generalNode.ToNode(xmlDoc, "synctitleblocks", SyncTitleBlocks);
                generalNode.ToNode(xmlDoc, "useselectionfilters", UseSelectionFilters);
                generalNode.ToNode(xmlDoc, "useobjectsnap", UseObjectSnap);
                generalNode.ToNode(xmlDoc, "gridsnapincrement", GridSnapIncrement.ToString());

                // One "selectionfilter" child per enum value, written by name. Open parses each
                // child's text back with Enum.Parse.
                XmlElement selfilters = xmlDoc.CreateElement("selectionfilters");
                foreach (EntityManager.SelectionFilter sf in this.SelectionFilter)
                {
                    selfilters.ToNode(xmlDoc, "selectionfilter", sf.ToString());
                }
                generalNode.AppendChild(selfilters);


                XmlElement objsnaps = xmlDoc.CreateElement("objectsnaps");
                foreach (EntityManager.ObjectSnap sf in this.ObjectSnapSettings)
                {
                    objsnaps.ToNode(xmlDoc, "objectsnap", sf.ToString());
                }
                generalNode.AppendChild(objsnaps);

                rootElement.AppendChild(generalNode);

                XmlElement userNode = xmlDoc.CreateElement("user");
                // Identity fields go through ToEncryptedString, and Open reverses this with
                // FromEncryptedString unless the stored visualuserid is literally "0".
                var be = new BaseEncrytion();
                userNode.ToNode(xmlDoc, "username", be.ToEncryptedString(User.UserName));
                userNode.ToNode(xmlDoc, "networkusername", be.ToEncryptedString(User.NetworkUserName));
                userNode.ToNode(xmlDoc, "visualuserid", be.ToEncryptedString(User.VisualUserID.ToString()));
                userNode.ToNode(xmlDoc, "agencyname", be.ToEncryptedString(User.AgencyName));
                userNode.ToNode(xmlDoc, "agencynumber", be.ToEncryptedString(User.AgencyNumber));
                // Enums are cast to int before writing, matching the integer casts in Open.
                // Renaming enum members does not affect files, but reordering them does.
                userNode.ToNode(xmlDoc, "theme", (int)User.Theme);
                userNode.ToNode(xmlDoc, "designergridstyle", (int)User.DesignerGridStyle);
                userNode.ToNode(xmlDoc, "debugenabled", User.DebugEnabled);
                userNode.ToNode(xmlDoc, "loggingenabled", User.LoggingEnabled);
                userNode.ToNode(xmlDoc, "printbackcolor", User.PrintBackColor);
                userNode.ToNode(xmlDoc, "riserbackcolor", User.RiserBackColor);
                userNode.ToNode(xmlDoc, "designerbackcolor", User.DesignerBackColor);
                userNode.ToNode(xmlDoc, "designergridcolor", User.DesignerGridColor);
                userNode.ToNode(xmlDoc, "antialias", (int)User.AntiAlias);
                userNode.ToNode(xmlDoc, "showcoloredorigins", User.ShowColoredOrigins);
                userNode.ToNode(xmlDoc, "showtabwell", User.ShowTabWell);
                userNode.ToNode(xmlDoc, "enableselectionglow", User.EnableSelectionGlow);
                userNode.ToNode(xmlDoc, "selectioncolor", User.SelectionColor);
                userNode.ToNode(xmlDoc, "highlightcolor", User.HighlightColor);
                userNode.ToNode(xmlDoc, "coordsnapspacing", User.CoordSnapSpacing.ToString());
                userNode.ToNode(xmlDoc, "coordsnap", User.CoordSnap);
                userNode.ToNode(xmlDoc, "favoritelabels", User.FavoriteLabels);
                userNode.ToNode(xmlDoc, "clickdragall", User.ClickDragAll);
                userNode.ToNode(xmlDoc, "hideuniqueids", User.HideUniqueIds);
                userNode.ToNode(xmlDoc, "hideuniqueidsdefaultchanged", User.HideUniqueIdsDefaultChanged);
                userNode.ToNode(xmlDoc, "dynamicwireheight", User.DynamicWireHeight);
                userNode.ToNode(xmlDoc, "defaultwireheight", User.DefaultWireHeight.ToString());
                userNode.ToNode(xmlDoc, "titleblocklogo", User.DefaultTitleblockLogo);
                userNode.ToNode(xmlDoc, "autosaveinterval", User.AutosaveInterval.ToString());

                rootElement.AppendChild(userNode);

                // Besides the product-picker fields, this section repeats the window geometry.
                // Open reads only the four product fields from it.
                XmlElement pseln = xmlDoc.CreateElement("productselection");
                pseln.ToNode(xmlDoc, "lastbrand", ProdSelection.LastBrand);
                pseln.ToNode(xmlDoc, "lastproducttype", ProdSelection.LastProductType);
                pseln.ToNode(xmlDoc, "lastseries", ProdSelection.LastSeries.ToString());
                pseln.ToNode(xmlDoc, "selectedonly", ProdSelection.SelectedOnly);
                pseln.ToNode(xmlDoc, "windowstate", WindowState.ToString());
                pseln.ToNode(xmlDoc, "windowtop", WindowTop.ToString());
                pseln.ToNode(xmlDoc, "windowleft", WindowLeft.ToString());
                pseln.ToNode(xmlDoc, "windowwidth", WindowWidth.ToString());
                pseln.ToNode(xmlDoc, "windowheight", WindowHeight.ToString());
                rootElement.AppendChild(pseln);

                //Print Settings
                rootElement.AppendChild(DefaultPrintSettings.ToXMLNode(xmlDoc));

                // Each binding is written as command name, key and modifier name. Open matches
                // bindings back to existing shortcuts by command name.
                XmlElement bindingsNode = xmlDoc.CreateElement("keybindings");
                foreach (Shortcut shortcut in ShortCuts.Shortcuts)
                {
                    XmlElement bindingNode = xmlDoc.CreateElement("binding");
                    bindingNode.ToNode(xmlDoc, "cmd", shortcut.CommandName);
                    bindingNode.ToNode(xmlDoc, "key", shortcut.Key);
                    bindingNode.ToNode(xmlDoc, "modifier", shortcut.KeyModifier.ToString());
                    bindingsNode.AppendChild(bindingNode);
                }

                rootElement.AppendChild(bindingsNode);

                XmlElement filesNode = xmlDoc.CreateElement("recentfiles");
                foreach (string file in RecentFiles)
                {
                    // Null or empty entries are dropped, so they never reach the file as empty
                    // nodes.
                    if (string.IsNullOrEmpty(file) == false)
                        filesNode.ToNode(xmlDoc, "recentfile", file);
                }
                rootElement.AppendChild(filesNode);

                XmlElement placesNode = xmlDoc.CreateElement("recentplaces");
                foreach (string place in RecentPlaces)
                {
                    if (string.IsNullOrEmpty(place) == false)
                        placesNode.ToNode(xmlDoc, "recentplace", place);
                }
                rootElement.AppendChild(placesNode);

                // A null encoding makes XmlTextWriter write UTF-8, and Indented formatting spreads
                // the output over separate lines.
                XmlTextWriter tw = new XmlTextWriter(fileName, null);
                tw.Formatting = Formatting.Indented;
                xmlDoc.Save(tw);
                tw.Close();

                xmlDoc = null;
            }

            /// <summary>
            /// Overlays the settings found in fileName onto the current values. A missing file
            /// returns at once and leaves all values as they are. An exception anywhere in the
            /// outer block goes to UI.HandleError, and values assigned before the failure stay
            /// loaded, so a partly read file can leave a mix of file values and earlier values.
            /// </summary>
            public void Open(string fileName)
            {
                if (File.Exists(fileName) == false) return;

                try
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.Load(fileName);

                    // "//settings" finds a settings element at any depth. When none exists,
                    // rootElement is null and the next lookup throws into the outer catch.
                    XmlElement rootElement = (XmlElement)xmlDoc.SelectSingleNode("//settings");

                    //General 
                    XmlNode generalNode = rootElement.GetChildNode("general");
                    WindowState = generalNode.GetIntFromChildNode("windowstate");
                    WindowTop = generalNode.GetIntFromChildNode("windowtop");
                    WindowLeft = generalNode.GetIntFromChildNode("windowleft");
                    WindowWidth = generalNode.GetIntFromChildNode("windowwidth");
                    WindowHeight = generalNode.GetIntFromChildNode("windowheight");
                    SideBarWidthLeft = generalNode.GetIntFromChildNode("sidebarwidthleft");
                    SideBarWidthRight = generalNode.GetIntFromChildNode("sidebarwidthright");
                    // A missing folder node falls back to the user's Documents folder. Missing
                    // project file and template nodes fall back to empty strings.
                    LastFolderBrowsed = generalNode.GetStringFromChildNode("lastfolderbrowsed", Environment.GetFolderPath(Environment.SpecialFolder.Personal));
                    LastProjectFolder = generalNode.GetStringFromChildNode("lastprojectfolder", Environment.GetFolderPath(Environment.SpecialFolder.Personal));
                    LastProjectFile = generalNode.GetStringFromChildNode("lastprojectfile", "");
                    DefaultPrintTemplate = generalNode.GetStringFromChildNode("defaultprinttemplate", "");
                    SyncTitleBlocks = generalNode.GetBoolFromChildNode("synctitleblocks");
                    UseSelectionFilters = generalNode.GetBoolFromChildNode("useselectionfilters");
                    UseObjectSnap = generalNode.GetBoolFromChildNode("useobjectsnap");
                    GridSnapIncrement = generalNode.GetDoubleFromChildNode("gridsnapincrement");

                    // A bad filter or snap name is caught here and does not reach HandleError.
                    // Because each array is assigned only after its loop finishes, a failure in
                    // the filter loop keeps the previous filters and snaps, and a failure in the
                    // snap loop keeps only the previous snaps.
                    try
                    {
                        // When the node is absent, the list stays empty and SelectionFilter
                        // becomes an empty array rather than keeping the constructor defaults.
                        XmlNode selfilters = generalNode.GetChildNode("selectionfilters");
                        List<EntityManager.SelectionFilter> filters = new List<EntityManager.SelectionFilter>();
                        if (selfilters != null)
                        {
                            foreach (XmlNode n in selfilters.ChildNodes)
                            {
                                object obj;

                                obj = Enum.Parse(typeof(EntityManager.SelectionFilter), n.InnerText);
                                filters.Add((EntityManager.SelectionFilter)obj);
                            }
                        }

                        SelectionFilter = filters.ToArray();

                        XmlNode objsnaps = generalNode.GetChildNode("objectsnaps");
                        List<EntityManager.ObjectSnap> snaps = new List<EntityManager.ObjectSnap>();
                        if(objsnaps != null)
                        {
                            foreach (XmlNode n in objsnaps.ChildNodes)
                            {
                                object obj;

                                obj = Enum.Parse(typeof(EntityManager.ObjectSnap), n.InnerText);
                                snaps.Add((EntityManager.ObjectSnap)obj);
                            }
                        }

                        ObjectSnapSettings = snaps.ToArray();
                    }
                    catch (Exception)
                    {
                    }

                    XmlNode userNode = rootElement.GetChildNode("user");
                    var be = new BaseEncrytion();
                    // The stored text is compared before any decryption. When it is exactly "0",
                    // all four identity fields are read as plain text. Any other text makes the
                    // else branch decrypt each field, including the network user name, which the
                    // plain branch does not read.
                    if (userNode.GetStringFromChildNode("visualuserid") == "0")
                    {
                        User.UserName = userNode.GetStringFromChildNode("username");
                        User.VisualUserID = userNode.GetIntFromChildNode("visualuserid");
                        User.AgencyName = userNode.GetStringFromChildNode("agencyname");
                        User.AgencyNumber = userNode.GetStringFromChildNode("agencynumber");
                    }
                    else
                    {
                        User.UserName = be.FromEncryptedString(userNode.GetStringFromChildNode("username"));
                        User.NetworkUserName = be.FromEncryptedString(userNode.GetStringFromChildNode("networkusername"));
                        User.AgencyName = be.FromEncryptedString(userNode.GetStringFromChildNode("agencyname"));
                        User.AgencyNumber = be.FromEncryptedString(userNode.GetStringFromChildNode("agencynumber"));
                        // The decrypted ID is parsed with TryParse, so text that is not a number
                        // leaves VisualUserID unchanged instead of throwing.
                        string uiduserstr = be.FromEncryptedString(userNode.GetStringFromChildNode("visualuserid"));
                        int uid = 0;
                        if (int.TryParse(uiduserstr, out uid))
                            User.VisualUserID = uid;
                    }
                    
                    // The integer is cast with no range check, so for example 7 yields a Themes
                    // value that matches no named member. The grid style and anti-alias casts
                    // below behave the same way.
                    int theme = userNode.GetIntFromChildNode("theme");
                    User.Theme = (ApplicationSettings.UserSettingsSection.Themes)theme;
                    User.DebugEnabled = userNode.GetBoolFromChildNode("debugenabled");
                    User.LoggingEnabled = userNode.GetBoolFromChildNode("loggingenabled");
                    User.PrintBackColor = userNode.GetColorFromChildNode("printbackcolor");
                    User.RiserBackColor = userNode.GetColorFromChildNode("riserbackcolor");
                    User.DesignerBackColor = userNode.GetColorFromChildNode("designerbackcolor");
                    User.DesignerGridColor = userNode.GetColorFromChildNode("designergridcolor");
                    int gridStyle = userNode.GetIntFromChildNode("designergridstyle");
                    User.DesignerGridStyle = (UserSettingsSection.GridStyle)gridStyle;
                    // The second argument 3 casts to AntiAliases.High.
                    int antiAlias = userNode.GetIntFromChildNode("antialias", 3);
                    User.AntiAlias = (UserSettingsSection.AntiAliases)antiAlias;
                    User.ShowColoredOrigins = userNode.GetBoolFromChildNode("showcoloredorigins");
                    // ShowTabWell passes true as its fallback argument, unlike the other flags
                    // nearby.
                    User.ShowTabWell = userNode.GetBoolFromChildNode("showtabwell", true);
                    User.EnableSelectionGlow = userNode.GetBoolFromChildNode("enableselectionglow");
                    User.SelectionColor = userNode.GetColorFromChildNode("selectioncolor");
                    User.HighlightColor = userNode.GetColorFromChildNode("highlightcolor");
                    User.FavoriteLabels = userNode.GetBoolFromChildNode("favoritelabels");
                    User.HideUniqueIds = userNode.GetBoolFromChildNode("hideuniqueids");
                    User.HideUniqueIdsDefaultChanged = userNode.GetBoolFromChildNode("hideuniqueidsdefaultchanged");
                    // When both flags read as false, both are turned on. Worked cases: a file with
                    // hideuniqueids=false and hideuniqueidsdefaultchanged=false loads as true and
                    // true. A file with false and true keeps the user's false.
                    if (User.HideUniqueIds == false && User.HideUniqueIdsDefaultChanged == false)
                    {
                        User.HideUniqueIds = true;
                        User.HideUniqueIdsDefaultChanged = true;
                    }
                    User.DynamicWireHeight = userNode.GetBoolFromChildNode("dynamicwireheight");
                    // Goes through the setter, so a zero or negative stored height leaves the
                    // current height in place.
                    User.DefaultWireHeight = userNode.GetDoubleFromChildNode("defaultwireheight");

                    // Color.Name returns the hex text for colors built from ARGB values, so
                    // "ff000000" means an opaque black loaded that way. It is replaced with the
                    // constructor's default. A named Color.Black has the name "Black" and is not
                    // matched.
                    if (User.HighlightColor.Name == "ff000000") User.HighlightColor = Color.Orange;
                    if (User.SelectionColor.Name == "ff000000") User.SelectionColor = Color.Red;

                    User.CoordSnap = userNode.GetBoolFromChildNode("coordsnap");
                    User.CoordSnapSpacing = userNode.GetDoubleFromChildNode("coordsnapspacing");
                    // The second argument is a fixed default logo path under ProgramData.
                    User.TitleblockLogo = userNode.GetStringFromChildNode("titleblocklogo", @"C:\ProgramData\Visual Controls 2017\Templates\Common\Titleblock Logo.dwg");
                    // Any stored path containing the first ProgramData folder segment is rewritten
                    // to use the second, which is the folder the fallback path above uses.
                    // Assigning TitleblockLogo again also clears the cached logo symbol.
                    if (User.TitleblockLogo.Contains("ProgramData\\Visual Solutions"))
                        User.TitleblockLogo = User.TitleblockLogo.Replace(@"ProgramData\Visual Solutions", @"ProgramData\Visual Controls 2017");
                    // Save writes DefaultTitleblockLogo, so copying the loaded path here lets the
                    // next Save keep it.
                    User.DefaultTitleblockLogo = User.TitleblockLogo;

                    User.AutosaveInterval = userNode.GetDoubleFromChildNode("autosaveinterval");

                    if (User.AutosaveInterval < 0.1)
                        User.AutosaveInterval = 2.5;


                    //product selection
                    XmlNode pselnNode = rootElement.GetChildNode("productselection");
                    // Unlike the user section, this node is used without a null check, so a file
                    // without "productselection" throws into the outer catch before print
                    // settings, key bindings and recent lists load.
                    ProdSelection.LastBrand = pselnNode.GetStringFromChildNode("lastbrand", "NL");
                    ProdSelection.LastProductType = pselnNode.GetStringFromChildNode("lastproducttype");
                    ProdSelection.LastSeries = pselnNode.GetIntFromChildNode("lastseries");
                    ProdSelection.SelectedOnly = pselnNode.GetBoolFromChildNode("selectedonly");

                    // The node is passed straight to FromXMLNode, which receives null when the
                    // file has no "printsettings" element.
                    XmlNode printNode = rootElement.GetChildNode("printsettings");
                    DefaultPrintSettings.FromXMLNode(printNode);

                    // Bindings for commands that the controller does not already hold are skipped.
                    // For a command that matches, only the first shortcut with that CommandName is
                    // updated, because of the break.
                    XmlNode bindingsNode = rootElement.GetChildNode("keybindings");
                    if (bindingsNode != null)
                    {
                        foreach (XmlNode bindingNode in bindingsNode.ChildNodes)
                        {
                            string cmdName = bindingNode.GetStringFromChildNode("cmd");
                            string key = bindingNode.GetStringFromChildNode("key");
                            string func = bindingNode.GetStringFromChildNode("function");
                            // Enum.Parse throws on modifier text that is not a KeyboardModifiers
                            // name. That exception reaches the outer catch, so the recent lists
                            // after it are not loaded.
                            Shortcut.KeyboardModifiers modifier = (Shortcut.KeyboardModifiers)Enum.Parse(typeof(Shortcut.KeyboardModifiers), bindingNode.GetStringFromChildNode("modifier"));

                            foreach (Shortcut s in ShortCuts.Shortcuts)
                            {
                                if (s.CommandName == cmdName)
                                {
                                    s.Key = key;
                                    s.KeyModifier = modifier;
                                    break;
                                }
                            }
                        }
                    }

                    // This lookup happens before the inner try. If the element is missing, the
                    // foreach below throws a NullReferenceException that the empty catch absorbs,
                    // and recent places are then skipped as well.
                    XmlNode filesNode = rootElement.GetChildNode("recentfiles");
                    try
                    {
                        // Iterates the node's children directly, so every child counts as an entry
                        // whatever its element name.
                        foreach (XmlNode fileNode in filesNode)
                        {
                            string file = fileNode.InnerText;
                            if (string.IsNullOrEmpty(file) == false)
                                RecentFiles.Add(file);
                        }

                        XmlNode placesNode = rootElement.GetChildNode("recentplaces");
                        if (placesNode != null)
                        {
                            foreach (XmlNode placeNode in placesNode)
                            {
                                string file = placeNode.InnerText;
                                if (string.IsNullOrEmpty(file) == false)
                                    RecentPlaces.Add(file);
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                catch (Exception e)
                {
                    // Reports through the UI controller and does not rethrow, so callers of Open
                    // cannot tell a failed load from a successful one.
                    UI.HandleError("Error opening settings.", e, "");
                }
            }

            /// <summary>
            /// Puts back the common logo path under a fixed ProgramData folder.
            /// DefaultTitleblockLogo is set first because the TitleblockLogo assignment copies from
            /// it, and that assignment also clears the cached symbol.
            /// </summary>
            public void ResetTitleblockLogo()
            {
                User.DefaultTitleblockLogo = @"C:\ProgramData\Visual Controls 2020\Templates\Common\Titleblock Logo.dwg";
                User.TitleblockLogo = User.DefaultTitleblockLogo;
            }

            ///
            /// Theming
            /// 
            public Font SetDefaultFont()
            {
                // Returns a new Font on every call, and the caller owns it and should dispose it.
                var font = new Font("Segoe UI", 8.25f);

                return (font);
            }

            /// <summary>
            /// Themes ctrl and then every descendant, depth first. The type checks are independent
            /// ifs, not else-ifs, so a control whose runtime type satisfies more than one check is
            /// themed by each matching overload in order, and the later one's colors win.
            /// </summary>
            public void ThemeAllControls(Control ctrl)
            {
                // Each `as` cast yields null for a non-matching type, so only the branches whose
                // type fits ctrl run. The static type of the variable picks the overload at
                // compile time.
                TextBox tb = ctrl as TextBox;
                if (tb != null)
                {
                    ThemeControl(tb);
                }

                CheckBox cb = ctrl as CheckBox;
                if (cb != null)
                {
                    ThemeControl(cb);
                }

                Label lb = ctrl as Label;
                if (lb != null)
                {
                    ThemeControl(lb);
                }

                ComboBox cbo = ctrl as ComboBox;
                if(cbo != null)
                {
                    ThemeControl(cbo);
                }

                Panel pan = ctrl as Panel;
                if (pan != null)
                {
                    ThemeControl(pan);
                }

                DevComponents.AdvTree.AdvTree tree = ctrl as DevComponents.AdvTree.AdvTree;
                if (tree != null)
                {
                    ThemeControl(tree);
                }

                DevComponents.DotNetBar.LabelX lb2 = ctrl as DevComponents.DotNetBar.LabelX;
                if (lb2 != null)
                {
                    ThemeControl(lb2);
                }

                DevComponents.DotNetBar.ButtonX bt = ctrl as DevComponents.DotNetBar.ButtonX;
                if (bt != null)
                {
                    ThemeControl(bt);
                }

                Button bt3 = ctrl as Button;
                if (bt3 != null)
                {
                    ThemeControl(bt3);
                }

                DevComponents.DotNetBar.Controls.TextBoxX tb2 = ctrl as DevComponents.DotNetBar.Controls.TextBoxX;
                if (tb2 != null)
                {
                    ThemeControl(tb2);
                }

                DevComponents.DotNetBar.Controls.CheckBoxX cb2 = ctrl as DevComponents.DotNetBar.Controls.CheckBoxX;
                if (cb2 != null)
                {
                    ThemeControl(cb2);
                }

                DevComponents.DotNetBar.Controls.ComboBoxEx cb3 = ctrl as DevComponents.DotNetBar.Controls.ComboBoxEx;
                if (cb3 != null)
                {
                    ThemeControl(cb3);
                }

                DevComponents.DotNetBar.ListBoxAdv list2 = ctrl as DevComponents.DotNetBar.ListBoxAdv;
                if(list2 != null)
                {
                    ThemeControl(list2);
                }

                // HasChildren guards the loop, and each child goes through this same method, so
                // nested panels and their contents are all reached.
                if(ctrl.HasChildren)
                {
                    foreach(Control c in ctrl.Controls)
                    {
                        ThemeAllControls(c);
                    }
                }
            }

            /// <summary>
            /// Standard ComboBoxes take the panel background, while the DotNetBar ComboBoxEx
            /// overload uses BackGroundColor.
            /// </summary>
            public void ThemeControl(ComboBox ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = PanelBackground;
            }

            /// <summary>
            /// Flat style lets the assigned colors show instead of the system-drawn check box look.
            /// </summary>
            public void ThemeControl(CheckBox ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
                ctl.FlatStyle = FlatStyle.Flat;
            }
            
            public void ThemeControl(DevComponents.DotNetBar.Controls.CheckBoxX ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            public void ThemeControl(Label ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            public void ThemeControl(Panel ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = PanelBackground;
            }

            public void ThemeControl(DevComponents.DotNetBar.ButtonX ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            /// <summary>
            /// Flat style with a one-pixel border in BorderColor keeps the button's edge visible
            /// against a background of the same color.
            /// </summary>
            public void ThemeControl(Button ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
                ctl.FlatStyle = FlatStyle.Flat;
                ctl.FlatAppearance.BorderSize = 1;
                ctl.FlatAppearance.BorderColor = BorderColor;
            }

            public void ThemeControl(DevComponents.DotNetBar.LabelX ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            /// <summary>
            /// Sets only the text color. ThemeAllControls does not dispatch to this overload or to
            /// the PanelEx, ItemPanel, TextBoxItem, ComboBoxItem, ListView and LinkLabel overloads,
            /// so those must be called directly.
            /// </summary>
            public void ThemeControl(DevComponents.DotNetBar.ButtonItem ctl)
            {
                ctl.ForeColor = FontColor;

            }

            /// <summary>
            /// Both gradient stops of the panel style are set to BackGroundColor, so the panel
            /// paints as a single solid color.
            /// </summary>
            public void ThemeControl(DevComponents.DotNetBar.PanelEx ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
                ctl.Style.BackColor1.Color = BackGroundColor;
                ctl.Style.BackColor2.Color = BackGroundColor;
            }

            public void ThemeControl(DevComponents.DotNetBar.ItemPanel ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            /// <summary>
            /// DisabledBackColor is also set so a disabled box keeps the themed background instead
            /// of a system grey.
            /// </summary>
            public void ThemeControl(DevComponents.DotNetBar.Controls.TextBoxX ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = PanelBackground;
                ctl.DisabledBackColor = PanelBackground;
                // A box set to no border stays borderless. Any other border style becomes
                // FixedSingle so the border colors assigned next apply to a single line.
                if(ctl.BorderStyle != BorderStyle.None)
                    ctl.BorderStyle = BorderStyle.FixedSingle;
                ctl.Border.BorderColor = BorderColor;
                ctl.Border.BorderColor2 = BorderColor;
            }

            /// <summary>
            /// Forwards the hosted TextBoxX to its own overload, so both get the same treatment.
            /// </summary>
            public void ThemeControl(DevComponents.DotNetBar.TextBoxItem ctl)
            {
                ThemeControl(ctl.TextBox);
            }

            public void ThemeControl(DevComponents.DotNetBar.Controls.ComboBoxEx ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
                ctl.FlatStyle = FlatStyle.Flat; ;
            }

            public void ThemeControl(DevComponents.AdvTree.AdvTree ctl)
            {
                ctl.BackgroundStyle.BackColor = BackGroundColor;
                ctl.BackgroundStyle.BackColor2 = BackGroundColor;
                ctl.BackgroundStyle.BorderColor = BorderColor;
                ctl.BackgroundStyle.BorderColor2 = BorderColor;
                ctl.ForeColor = FontColor;
                ctl.Styles[0].TextColor = FontColor;
            }

            /// <summary>
            /// Themes the item's label and its hosted ComboBoxEx, then recurses into sub-items.
            /// </summary>
            public void ThemeControl(DevComponents.DotNetBar.ComboBoxItem ctl)
            {
                ctl.LabelForeColor = FontColor;

                ThemeControl(ctl.ComboBoxEx);

                // The foreach casts every sub-item to ComboBoxItem, so a sub-item of any other
                // type throws InvalidCastException here.
                foreach (DevComponents.DotNetBar.ComboBoxItem dd in ctl.SubItems)
                {
                    ThemeControl(dd);
                }
            }
            
            /// <summary>
            /// Applies panel colors to the grid body and cells, and BackGroundColor to header,
            /// column header and group header styles. Both gradient colors are set for each style
            /// so fills come out solid.
            /// </summary>
            public void ThemeSuperGrid(DevComponents.DotNetBar.SuperGrid.SuperGridControl ctl)
            {
                ctl.BackColor = PanelBackground;
                ctl.ForeColor = PanelBackground;

                ctl.DefaultVisualStyles.GridPanelStyle.Background.Color1= PanelBackground;
                ctl.DefaultVisualStyles.GridPanelStyle.Background.Color2 = PanelBackground;

                ctl.DefaultVisualStyles.CellStyles.Default.Background.Color1 = PanelBackground;
                ctl.DefaultVisualStyles.CellStyles.Default.Background.Color2 = PanelBackground;
                ctl.DefaultVisualStyles.CellStyles.Default.TextColor = FontColor;
                ctl.DefaultVisualStyles.CellStyles.ReadOnly.Background.Color1 = PanelBackground;
                ctl.DefaultVisualStyles.CellStyles.Default.Background.Color2 = PanelBackground;
                ctl.DefaultVisualStyles.CellStyles.Default.TextColor = FontColor;
                ctl.DefaultVisualStyles.HeaderStyles.Default.Background.Color1 = BackGroundColor;
                ctl.DefaultVisualStyles.HeaderStyles.Default.Background.Color2 = BackGroundColor;
                ctl.DefaultVisualStyles.HeaderStyles.Default.TextColor = FontColor;
                // Column header styles are set on PrimaryGrid's own visual styles rather than on
                // the control-wide defaults used for the other headers.
                ctl.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.Background.Color1 = BackGroundColor;
                ctl.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.Background.Color2 = BackGroundColor;
                ctl.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.TextColor = FontColor;

                ctl.DefaultVisualStyles.GroupHeaderStyles.Default.Background.Color1 = BackGroundColor;
                ctl.DefaultVisualStyles.GroupHeaderStyles.Default.Background.Color2 = BackGroundColor;
                ctl.DefaultVisualStyles.GroupHeaderStyles.Default.TextColor = FontColor;
            }

            public void ThemeControl(DevComponents.DotNetBar.ListBoxAdv ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            public void ThemeControl(ListView ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = BackGroundColor;
            }

            public void ThemeControl(TextBox ctl)
            {
                ctl.ForeColor = FontColor;
                ctl.BackColor = PanelBackground;
                if (ctl.BorderStyle != BorderStyle.None)
                    ctl.BorderStyle = BorderStyle.FixedSingle;
            }

            /// <summary>
            /// The light theme uses blue link text. The dark theme uses FontColor.
            /// </summary>
            public void ThemeControl(LinkLabel ctl)
            {
                if (User.Theme == ApplicationSettings.UserSettingsSection.Themes.Dark)
                    ctl.ForeColor = FontColor;
                else
                    ctl.ForeColor = Color.Blue;
                // LinkColor copies the ForeColor chosen above, so the link text and plain text
                // render in the same color.
                ctl.LinkColor = ctl.ForeColor;
                ctl.BackColor = BackGroundColor;
            }
    }
}
