/*
 * Abstract factory that produces the process launcher used to start the target.
 */
namespace ShellFace
{
    abstract class ProcessLauncherServiceFactory
    {
        public abstract IProcessLauncherService CreateProcessLauncherService();
    }
}
