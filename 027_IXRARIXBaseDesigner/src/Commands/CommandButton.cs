/*
 * Describes a button a running command offers: a label or image, tooltip, key, action and owning
 * command. BaseCommand.CommandButtonClicked runs Execute for Apply and Cancel for Cancel; Custom
 * gets no handling there, so a subclass must override that method to act on it.
 */
using System;

using System.Drawing;

using System.Windows.Forms;



namespace IXRARIX.BaseDesigner.Commands
{
    public class CommandButton
    {
        public enum commandButtonActions
        {
            Apply,
            Cancel,
            Custom
        }
        public string Name
        {
            get;set;
        }
        public string Tooltip
        {
            get; set;
        }
        public Image Image { get; set; }
        public string Key
        {
            get;set;
        }

        public BaseCommand Command
        {
            get; set;
        }
        public commandButtonActions Action {
            get;set;
        }

        public CommandButton(string nameOrSymbol, string tooltip, string key, commandButtonActions action, BaseCommand cmd)
        {
            Name = nameOrSymbol;
            Tooltip = tooltip;
            Key = key;
            Action = action;
            Command = cmd;

        }

        /// <summary>
        /// Image buttons get an empty Name.
        /// </summary>
        public CommandButton(Image Image16, string tooltip, string key, commandButtonActions action, BaseCommand cmd)
        {
            Name = "";
            Image = Image16;
            Tooltip = tooltip;
            Key = key;
            Action = action;
            Command = cmd;
        }
    }
}
