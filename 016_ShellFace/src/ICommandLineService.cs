/*
 * Contract for obtaining the raw argument text forwarded to another process.
 */
namespace ShellFace
{
    interface ICommandLineService
    {
        string ResolveArguments();
    }
}
