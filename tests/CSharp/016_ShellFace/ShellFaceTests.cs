using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Xunit;

public class ShellFaceTests
{
    [Fact]
    public void StartsVisualMainFromItsFolderWithTheSameArguments()
    {
        // A folder with a space, so the program path itself is quoted on the command line.
        string dir = Path.Combine(Path.GetTempPath(), "ShellFace run " + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        foreach (string exe in new[] { "ShellFace.exe", "VisualMain.exe" })
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe), Path.Combine(dir, exe));

        var start = new ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
            "\"" + Path.Combine(dir, "ShellFace.exe") + "\" /project \"C:\\My Jobs\\a.vis\"") { UseShellExecute = false };
        using (Process shell = Process.Start(start)) shell.WaitForExit();

        // ShellFace does not wait for VisualMain: its stand-in writes the arguments it got beside itself.
        string[] got = new string[0];
        for (int i = 0; i < 100 && got.Length < 2; i++)
        {
            Thread.Sleep(100);
            try { got = File.ReadAllLines(Path.Combine(dir, "VisualMain.args.txt")); } catch (IOException) { }
        }
        Directory.Delete(dir, true);
        Assert.Equal(new[] { "/project", "C:\\My Jobs\\a.vis" }, got);
    }
}
