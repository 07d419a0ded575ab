/*
 * Concrete factory that creates a new Windows process launcher on each call.
 */
namespace ShellFace
{
    class WindowsProcessLauncherServiceFactory : ProcessLauncherServiceFactory
    {
        public override IProcessLauncherService CreateProcessLauncherService()
        {
            return new WindowsProcessLauncherService();
        }
    }
}
