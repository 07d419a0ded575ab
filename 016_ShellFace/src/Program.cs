using System.IO;
using System.Reflection;

namespace ShellFace
{
    class Program
    {
        // This is the command line service object which will provide
        // command line argument services
        private static ICommandLineService
            _commandLineService;

        // This is the process launcher service object
        private static IProcessLauncherService _processLauncherService;

        // This is the filename of the target program
        private const string TARGET_FILE = "VisualMain.exe";

        /// <summary>
        /// Forwards this launcher's own arguments to the target program and returns without waiting
        /// for it to exit.
        /// </summary>
        static void Main(string[] args)
        {
            // Create the services objects
            _commandLineService = new WindowsCommandLineServiceFactory().CreateCommandLineService();
            // Services are created before use because the static fields start out null.
            _processLauncherService = new WindowsProcessLauncherServiceFactory().CreateProcessLauncherService();

            // Get the arguments to be passed to TARGET_FILE
            string targetArgs = _commandLineService.ResolveArguments();

            // Compute the absolute path to TARGET_FILE
            string target = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), TARGET_FILE);

            // Start the desired process
            _processLauncherService.LaunchProcess(target, targetArgs);
        }
    }
}
