/*
 * Abstract factory that produces the command line service queried at startup.
 */
namespace ShellFace
{
    abstract class CommandLineServiceFactory
    {
        public abstract ICommandLineService CreateCommandLineService();
    }
}
