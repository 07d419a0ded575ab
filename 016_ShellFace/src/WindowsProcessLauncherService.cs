/*
 * Starts the given executable with the unsplit argument string through Process.Start and returns
 * the started process.
 */
using System.Diagnostics;

namespace ShellFace
{
    class WindowsProcessLauncherService : IProcessLauncherService
    {
        public Process LaunchProcess(string executablePath, string arguments)
        {
            return Process.Start(new ProcessStartInfo(executablePath, arguments));
        }
    }
}
