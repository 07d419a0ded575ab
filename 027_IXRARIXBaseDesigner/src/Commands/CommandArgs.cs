/*
 * Carries a command's identity and display data: id, name, ribbon category, small icon, shortcut,
 * and an optional parameter or object. Each constructor fills only the fields it takes; the rest
 * keep their defaults, which are null, or none for Category and ShortCutModifier.
 * CommandController builds these for its details list and to ask the designer to run a command by
 * name.
 */
using System;
using System.Drawing;


namespace IXRARIX.BaseDesigner.Commands
{
    /// <summary>
    /// This class is for the Command's interface information
    /// </summary>
    public class CommandArgs
    {
        public int ID;
        public string Name;
        public CommandCategory Category;
        public Image Image16x16;
        /// <summary>
        /// ShortCut and ShortCutModifier hold the values passed in, so later changes to the
        /// command's own shortcut do not reach an existing CommandArgs.
        /// </summary>
        public string ShortCut;
        public Shortcut.KeyboardModifiers ShortCutModifier;
        public string OptionalParameter;
        public object OptionalObject;

        /// <summary>
        /// Command Selection Event Args
        /// </summary>
        /// <param name="id"></param>
        /// <param name="name"></param>
        public CommandArgs(int id, string name)
        {
            ID = id;
            Name = name;
        }

        /// <summary>
        /// Command Selection Event Args
        /// </summary>
        /// <param name="id"></param>
        /// <param name="name"></param>
        public CommandArgs(int id, string name, string param)
        {
            ID = id;
            Name = name;
            OptionalParameter = param;
            // An empty or null name falls back to the parameter, so new CommandArgs(0, "", "Line")
            // gets Name "Line".
            if (String.IsNullOrEmpty(name))
            {
                Name = OptionalParameter;
            }
        }

        /// <summary>
        /// Command Selection Event Args
        /// </summary>
        /// <param name="id"></param>
        /// <param name="name"></param>
        public CommandArgs(int id, string name, string param, object obj)
        {
            ID = id;
            Name = name;
            OptionalParameter = param;
            OptionalObject = obj;
        }


        /// <summary>
        /// CommandItem class for the ribbon list box of commands
        /// </summary>
        /// <param name="id"></param>
        /// <param name="cat"></param>
        /// <param name="name"></param>

        public CommandArgs(int id, CommandCategory cat, string name, Image image, object obj)
        {
            ID = id;
            Name = name;
            Category = cat;
            Image16x16 = image;
            OptionalObject = obj;
        }

        public CommandArgs(int id, CommandCategory cat, string name)
        {
            ID = id;
            Name = name;
            Category = cat;
        }



        public CommandArgs(int id, CommandCategory cat, string name, Image image)
        {
            ID = id;
            Name = name;
            Category = cat;
            Image16x16 = image;
        }

        /// <summary>
        /// CommandController.RegisterCMD uses this overload to record a command together with its
        /// shortcut at registration time.
        /// </summary>
        public CommandArgs(int id, CommandCategory cat, string name, Image image, string shortcut, Shortcut.KeyboardModifiers modifier)
        {
            ID = id;
            Name = name;
            Category = cat;
            Image16x16 = image;
            ShortCut = shortcut;
            ShortCutModifier = modifier;
        }

        public CommandArgs(int id, CommandCategory cat, string name, Image image, string param)
        {
            ID = id;
            Name = name;
            Category = cat;
            Image16x16 = image;
            OptionalParameter = param;
        }





    }

    /// <summary>
    /// none is the value Category keeps when a constructor takes no category.
    /// </summary>
    public enum CommandCategory
    {
        none,
        Home,
        Insert,
        Modify,
        Project,
        View,

        Contruct,
        Controls,
        Objects,
        Recent,
        Product,
    }
}
