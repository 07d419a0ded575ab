/*
 * Contract for starting an executable with an argument string and returning its Process.
 */
using System.Diagnostics;

namespace ShellFace
{
    internal interface IProcessLauncherService
    {
        Process LaunchProcess(string executablePath, string arguments);
    }
}
