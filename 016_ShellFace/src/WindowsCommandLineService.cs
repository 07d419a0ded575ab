/*
 * Recovers the arguments as typed by cutting the program's own path out of the raw command line.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ShellFace
{
    class WindowsCommandLineService : ICommandLineService
    {
        public string ResolveArguments()
        {
            string caller = Environment.GetCommandLineArgs().FirstOrDefault() ?? String.Empty;
            string command = Environment.CommandLine;

            // For example, "C:\a b\x.exe" foo becomes "" foo after the removal, then " foo" once
            // the quotes are trimmed.
            string remainder = command.Remove(command.IndexOf(caller), caller.Length).TrimStart(new char[] { '\"' });
            // Dropping the one separating space gives "foo".
            return remainder.Length > 0 ? remainder.Substring(1) : remainder;
        }
    }
}
