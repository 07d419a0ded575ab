// Stand-in for the licence server: console start of LicenseHost (refuses every request, on 127.0.0.1).
// Usage: mono LicenseServer.exe [port]
using System;
using System.Threading;

namespace LicenseServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8733;
            using (var host = new LicenseHost())
            {
                host.Start(port);
                Console.WriteLine("LicenseServiceURL = " + host.URL);
                Console.WriteLine("Refuses every login and licence request. Ctrl+C stops.");
                new ManualResetEvent(false).WaitOne();
            }
        }
    }
}
