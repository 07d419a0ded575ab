/*
 * Keeps a registry of prototype commands and hands out fresh instances of them. Registration adds
 * the prototype to Commands and a CommandArgs summary to CommandDetailsList. Lookups by id, name
 * or key event find the prototype and build a new object of the same type through reflection. Each
 * new object receives either the designer alone or an empty entity array plus the designer. When
 * no registered command matches a key, the project's shortcut table is searched and the command is
 * run through the designer instead of being returned.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;

using System.Windows;
using System.Windows.Forms;




using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.Commands
{
    public class CommandController
    {
        /// <summary>
        /// Holds prototypes only; callers receive new instances, never these objects.
        /// </summary>
        public List<BaseCommand> Commands = new List<BaseCommand>();
        /// <summary>
        /// Can hold entries with no prototype in Commands, added by the id-based RegisterCMD
        /// overloads.
        /// </summary>
        public List<CommandArgs> CommandDetailsList = new List<CommandArgs>();
        protected BaseDesigner designer;

        public CommandController(BaseDesigner thisDesigner)
        {
            designer = thisDesigner;
            RegisterCommonCMDs();
        }

        /// <summary>
        /// convert the designer's command item list to 
        /// ribbon command list
        /// </summary>
        /// <returns></returns>
        public List<CommandArgs> ToCommandItemList()
        {
            return CommandDetailsList;
        }


        private object[] GetDesignerConstructorArgs()
        {

            return new object[] { designer};
        }

        /// <summary>
        /// The array is empty, so a command built this way starts with no entities handed to it.
        /// </summary>
        private object[] GetEntitiesAndDesignerConstructorArgs()
        {
            Entity[] entities = new Entity[0];
            return new object[] { entities, designer };
        }

        public BaseCommand GetCMDByID(int id)
        {
            foreach (BaseCommand cmd in Commands)
            {
                if(cmd.ID == id){
                    BaseCommand success = null;

                    //Look for the designer constructor, if not, use the one that takes the array of entities.
                    try
                    {
                        // Activator.CreateInstance throws MissingMethodException when the type has
                        // no constructor taking only the designer; the catch then tries the
                        // (Entity[], BaseDesigner) form, and if that also fails the exception
                        // propagates.
                        success = (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetDesignerConstructorArgs()); 
                    }
                    catch (Exception e)
                    {
                        success = (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetEntitiesAndDesignerConstructorArgs());
                    }

                    return success;
                }
            }
            return null;
        }

        public BaseCommand GetCMDByName(string name)
        {
            foreach (BaseCommand cmd in Commands)
            {
                if (cmd.Name.ToLower() == name.ToLower())
                {
                    BaseCommand success = null;

                    //Look for the constructor that takes the array of entities, if not, use the designer constructor.
                    try
                    {

                        Type t = cmd.GetType();
                        ConstructorInfo[] myConstructorInfo = t.GetConstructors();
                        foreach (ConstructorInfo i in myConstructorInfo)
                        {
                            // Any public constructor with two parameters is taken as the
                            // entity-array form, so here that form is preferred over the
                            // designer-only one that GetCMDByID tries first.
                            if (i.GetParameters().Count() == 2)
                            {
                                return (BaseCommand)Activator.CreateInstance(t, GetEntitiesAndDesignerConstructorArgs()); 
                            
                            }
                        }
                        return (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetDesignerConstructorArgs()); 
                    }
                    catch (Exception e)
                    {
                        success = (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetDesignerConstructorArgs());
                    }

                    return success;
                }
            }
            return null;
        }

        public BaseCommand GetCMDByShortCut(KeyEventArgs e)
        {


            // Key names are lowered and mapped to the stored shortcut text: Keys.Oemplus or
            // Keys.Add becomes "+", and Keys.Return becomes "enter". Letters and function keys
            // stay as they are, for example "r" or "f5".
            string key = e.KeyCode.ToString().ToLower();
            if (key == "oemplus" || key == "add")
            {
                key = "+";
            }
            if (key == "oemminus" || key == "subtract")
            {
                key = "-";
            }
            if (key == "oemperiod")
            {
                key = ">";
            }
            if (key == "oemcomma")
            {
                key = "<";
            }
            if(key == "back")
            {
                key = "backspace";
            }
            if (key == "return")
            {
                key = "enter";
            }

            // Later checks overwrite earlier ones, so with several modifiers held ALT wins over
            // SHIFT, which wins over CTL; Ctrl+Shift+S yields SHIFT.
            Shortcut.KeyboardModifiers shiftState = Shortcut.KeyboardModifiers.none;
            if (e.Control)
            {
                shiftState = Shortcut.KeyboardModifiers.CTL;
            }
            if (e.Shift)
            {
                shiftState = Shortcut.KeyboardModifiers.SHIFT;
            }
            if (e.Alt)
            {
                shiftState = Shortcut.KeyboardModifiers.ALT;
            }

            foreach (BaseCommand cmd in Commands)
            {
                // A command matches on key plus modifier, or on its function key alone whatever
                // modifiers are held; the first match in registration order is instantiated.
                if (((cmd.ShortCutKey.ToLower() == key && cmd.ShortCutKeyModifier == shiftState) || (!String.IsNullOrEmpty(cmd.FunctionKey) && cmd.FunctionKey.ToLower() == key)))
                {
                    try
                    {
                        return (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetDesignerConstructorArgs());
                    }
                    catch (Exception ex)
                    {
                        return (BaseCommand)Activator.CreateInstance(cmd.GetType(), GetEntitiesAndDesignerConstructorArgs());
                    }
                }
            }

            // Reached only when no registered command matches. The project settings table is
            // searched and any command found is executed directly, yet the method still returns
            // null, so a null result does not mean the key was ignored.
            Shortcut shortcut = designer.project.settings.ShortCuts.GetShortcut(key, shiftState);
            if (shortcut != null)
            {
                designer.ExecuteCommand(-1, new CommandArgs(0, shortcut.CommandName));
            }

            return null;
        }

        private void RegisterCommonCMDs()
        {

        }

        /// <summary>
        /// Adds the prototype and copies its ID, Name, ShortCutKey and modifier into
        /// CommandDetailsList, so shortcuts must be applied before this call for the details to
        /// show them.
        /// </summary>
        public void RegisterCMD(BaseCommand cmd, CommandCategory category, string cmdName, Image image, bool AddToQuickList)
        {
            if (VerifyCDM(cmd))
            {
                CommandDetailsList.Add(new CommandArgs(cmd.ID, category, cmd.Name, image, cmd.ShortCutKey, cmd.ShortCutKeyModifier));

                Commands.Add(cmd);
            }

        }
        public void RegisterCMD(int cmdID, CommandCategory category, string cmdName, Image image)
        {
            CommandDetailsList.Add(new CommandArgs(cmdID, category, cmdName, image));
        }
        public void RegisterCMD(int cmdID, CommandCategory category, string cmdName, Image image, string shortcut, Shortcut.KeyboardModifiers modifier)
        {
            CommandDetailsList.Add(new CommandArgs(cmdID, category, cmdName, image, shortcut, modifier));
        }


        /// <summary>
        /// Throws rather than returning false when an existing command's lowercased name equals the
        /// new command's name, so a duplicate surfaces as an exception from RegisterCMD and nothing
        /// is added.
        /// </summary>
        protected bool VerifyCDM(BaseCommand cmd)
        {
            foreach (BaseCommand c in Commands)
            {
                if (c.Name.ToLower() == cmd.Name)
                {
                    throw (new Exception(String.Format("Command name '{0}' already exists", cmd.Name)));
                }
            }
            return true;
        }
    }
}
