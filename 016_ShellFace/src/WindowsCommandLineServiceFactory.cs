/*
 * Concrete factory that returns a new Windows command line service on each call.
 */
namespace ShellFace
{
    class WindowsCommandLineServiceFactory : CommandLineServiceFactory
    {
        public override ICommandLineService CreateCommandLineService()
        {
            return new WindowsCommandLineService();
        }
    }
}
