// A stand-in for VisualMain.exe, the host program that ShellFace.exe starts: it writes the arguments
// it was given, one a line, to standard output and to VisualMain.args.txt beside itself.
using System;
using System.IO;

static class Program
{
    static void Main(string[] args)
    {
        foreach (string arg in args) Console.WriteLine(arg);
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VisualMain.args.txt"), args);
    }
}
