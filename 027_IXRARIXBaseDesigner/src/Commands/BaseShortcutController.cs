/*
 * Holds the table of keyboard shortcuts and connects it to commands. Each Shortcut pairs a display
 * name and a command name with a key, a modifier and an optional function key.
 * BaseShortcutController fills a default list, then copies key data onto matching BaseCommand
 * objects. It also looks entries up by command name, display name or key plus modifier, and
 * formats tooltips. Every lookup returns the first match in list order, so the order of the
 * defaults decides which entry wins when names or keys repeat.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.BaseDesigner.Commands
{
    public class Shortcut
    {
        /// <summary>
        /// The modifiers are distinct codes, not bit flags: Control with Shift is its own value
        /// CTLShift (4), not CTL combined with SHIFT.
        /// </summary>
        public enum KeyboardModifiers
        {
            none = 0,
            ALT = 1,
            CTL = 2,
            SHIFT = 3,
            CTLShift = 4,
        }
        /// <summary>
        /// Name is the text shown in tooltips and matched by GetShortcutByName; CommandName is what
        /// ApplyShorcutKeys and GetShortcut(string) compare with a command's Name.
        /// </summary>
        public string Name { get; set; }
        public string CommandName { get; set; }
        /// <summary>
        /// The defaults store keys in upper case ("R", "F5", "HOME"), which GetShortcut(key,
        /// modifier) depends on because it upper-cases its input before an exact compare.
        /// </summary>
        public string Key { get; set; }
        public KeyboardModifiers KeyModifier { get; set; }
        public string FunctionKey { get; set; }
        public bool Editable { get; set; }
      

        public Shortcut(String name, String cmdName, String key, bool canEdit)
        {
            Editable = canEdit;
            Name = name;
            CommandName = cmdName;
            Key = key;
            KeyModifier = KeyboardModifiers.none;
            FunctionKey = ""; //You could either type a function key, or just leave it blank
        }
        public Shortcut(String name, String cmdName, String key, KeyboardModifiers modifier, bool canEdit)
        {
            Editable = canEdit;
            Name = name;
            CommandName = cmdName;
            Key = key;
            KeyModifier = modifier;
            FunctionKey = "";
        }
        /// <summary>
        /// Only this constructor sets a function key, and it always marks the entry editable.
        /// </summary>
        public Shortcut(String name, String cmdName, String key, KeyboardModifiers modifier, string functionKey)
        {
            Editable = true; //This is only used for functoin keys, which do not need to be default.
            Name = name;
            CommandName = cmdName;
            Key = key;
            KeyModifier = modifier;
            FunctionKey = functionKey;
        }

        /// <summary>
        /// MemberwiseClone gives a shallow copy; since every property is a string, enum or bool,
        /// assigning a property on the clone leaves the original unchanged.
        /// </summary>
        public virtual Shortcut Clone()
        {
            return (Shortcut)this.MemberwiseClone();
        }
    }

    /// <summary>
    /// The class which holds the shorcut keys for commands, maob functions and controls
    /// </summary>
    /// 
    public class BaseShortcutController
    {
        public List<Shortcut> Shortcuts {
            get;
            set;
        }

        /// <summary>
        /// Keys repeat across modifiers, so key and modifier together identify an entry: "R" maps
        /// to Redo with CTL, Rectangle2pt with ALT, Rotate with SHIFT and RoomRectangular2pt with
        /// none.
        /// </summary>
        public BaseShortcutController()
        {
            Shortcuts = new List<Shortcut>();

            // These nine entries all use CTL or CTLShift, so they never collide with the plain
            // letter keys below; "Save" appears twice, and GetShortcutByName("Save") returns the
            // CTL one.
            Shortcuts.Add(new Shortcut("Open", "none", "O", Shortcut.KeyboardModifiers.CTL, false));
            Shortcuts.Add(new Shortcut("Save", "none", "S", Shortcut.KeyboardModifiers.CTL, false));
            Shortcuts.Add(new Shortcut("Save", "none", "S", Shortcut.KeyboardModifiers.CTLShift, false));
            Shortcuts.Add(new Shortcut("Add Design", "none", "N", Shortcut.KeyboardModifiers.CTLShift, false));
            Shortcuts.Add(new Shortcut("Add Print Page", "none", "P", Shortcut.KeyboardModifiers.CTLShift, false));
            Shortcuts.Add(new Shortcut("Print", "none", "P", Shortcut.KeyboardModifiers.CTL, false));
            Shortcuts.Add(new Shortcut("Quit", "none", "Q", Shortcut.KeyboardModifiers.CTL, false));
            Shortcuts.Add(new Shortcut("Undo", "none", "Z", Shortcut.KeyboardModifiers.CTL, false));
            Shortcuts.Add(new Shortcut("Redo", "none", "R", Shortcut.KeyboardModifiers.CTL, false));



            // The four-argument entries get KeyboardModifiers.none, so Escape, A, L, T, P, HOME,
            // W, + and - match only when no modifier is held.
            Shortcuts.Add(new Shortcut("Cancel Command", "none", "ESCAPE", false));
            Shortcuts.Add(new Shortcut("Arc", "Arc", "A", true));
            Shortcuts.Add(new Shortcut("Line", "Line", "L", true));
            Shortcuts.Add(new Shortcut("Text", "Text", "T", true));
            Shortcuts.Add(new Shortcut("Circle", "Circle", "C", Shortcut.KeyboardModifiers.SHIFT, true));
            Shortcuts.Add(new Shortcut("Rectangle", "Rectangle2pt", "R", Shortcut.KeyboardModifiers.ALT, true));
            Shortcuts.Add(new Shortcut("Polygon", "ClosedPolyline", "P", true));
            Shortcuts.Add(new Shortcut("Copy", "Copy", "C", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Move", "Move", "M", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Erase", "Delete", "E", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Rotate", "Rotate", "R", Shortcut.KeyboardModifiers.SHIFT, true));

            Shortcuts.Add(new Shortcut("Connect", "wire2", "X", Shortcut.KeyboardModifiers.none, true));

            Shortcuts.Add(new Shortcut("Room", "RoomRectangular2pt", "R", Shortcut.KeyboardModifiers.none, true));

            Shortcuts.Add(new Shortcut("Zone", "ZoneRectangle2pt", "Z", Shortcut.KeyboardModifiers.none, true));
            // Function keys are stored in Key, not FunctionKey, so they match like any other key
            // with no modifier.
            Shortcuts.Add(new Shortcut("Toggle Sensor Paterns", "ToggleSensorPatterns", "F5", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Toggle Snaps", "togglesnaps", "F3", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Toggle Products", "ToggleProduct", "F9", Shortcut.KeyboardModifiers.none, true));

            Shortcuts.Add(new Shortcut("Angle", "Angle", "G", Shortcut.KeyboardModifiers.none, true));
            Shortcuts.Add(new Shortcut("Distance", "Distance", "D", Shortcut.KeyboardModifiers.none, true));

            Shortcuts.Add(new Shortcut("Zoom All", "ZoomAll", "HOME", true));
            Shortcuts.Add(new Shortcut("Zoom Window", "ZoomWindow", "W", true));
            Shortcuts.Add(new Shortcut("Zoom In", "ZoomIn", "+", true));
            Shortcuts.Add(new Shortcut("Zoom Out", "ZoomOut", "-", true));


        }
        /// <summary>
        /// For each command, the first shortcut whose CommandName equals the command's Name,
        /// ignoring case, is copied onto it and the search stops. The key is stored in lower case,
        /// so "Rectangle2pt" gets "r" with ALT. A command with no matching entry keeps its existing
        /// key data.
        /// </summary>
        public void ApplyShorcutKeys(List<BaseCommand> Commands)
        {
            foreach (BaseCommand cmd in Commands)
            {
                foreach (Shortcut shortcut in Shortcuts)
                {
                    if (shortcut.CommandName.ToLower() == cmd.Name.ToLower())
                    {
                        cmd.ShortCutKey = shortcut.Key.ToLower();
                        cmd.ShortCutKeyModifier = shortcut.KeyModifier;
                        cmd.FunctionKey = shortcut.FunctionKey;
                        break;
                    }
                }
                
            }
        }
        /// <summary>
        /// Exact, case-sensitive compare on CommandName; returns null when nothing matches.
        /// </summary>
        public Shortcut GetShortcut(String cmdName)
        {
            return Shortcuts.Where(x => x.CommandName == cmdName).FirstOrDefault();
        }

        public Shortcut GetShortcutByName(String displayName)
        {
            return Shortcuts.Where(x => x.Name == displayName).FirstOrDefault();
        }


        /// <summary>
        /// Only the key is upper-cased, so "home" with none finds Zoom All; the modifier must match
        /// exactly.
        /// </summary>
        public Shortcut GetShortcut(String key, Shortcut.KeyboardModifiers modifier)
        {
            key = key.ToUpper();	// Handle case of key
            return Shortcuts.Where(x => x.Key == key && x.KeyModifier == modifier).FirstOrDefault();
        }


        /// <summary>
        /// Builds the label from the display name and key, e.g. "Move (M)" for Move or "Rectangle
        /// (ALT+R)" for Rectangle2pt; when there is no entry it returns cmdName unchanged.
        /// </summary>
        public string SetToolTip(string cmdName)
        {
            Shortcut shortcut = GetShortcut(cmdName);

            string toolTip = cmdName;

            if (shortcut != null)
            {
                if (shortcut.KeyModifier == Shortcut.KeyboardModifiers.none)
                {
                    toolTip = String.Format("{0} ({1})", shortcut.Name, shortcut.Key.ToUpper());
                }
                else
                {
                    toolTip = String.Format("{0} ({1}+{2})", shortcut.Name, shortcut.KeyModifier.ToString().ToUpper(), shortcut.Key.ToUpper());
                }
            }

            return toolTip;

        }
    }
}
