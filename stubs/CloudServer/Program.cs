// Stand-in for the cloud SOAP servers: console start of CloudHost (serves both services on 127.0.0.1).
// Usage: mono CloudServer.exe [port] [dataFolder] [recordsFolder]
using System;
using System.IO;
using System.Threading;

namespace CloudServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8731;
            string baseDir = AppDomain.CurrentDomain.BaseDirectory;
            string data = args.Length > 1 ? args[1] : Path.Combine(baseDir, "CloudServerData");
            string records = args.Length > 2 ? args[2] : Path.Combine(baseDir, "CloudServerRecords");
            using (var host = new CloudHost(data, records))
            {
                host.Start(port);
                Console.WriteLine("ProductDataServiceURL = " + host.ProductDataURL);
                Console.WriteLine("VisualServicesURL     = " + host.VisualServicesURL);
                Console.WriteLine("Records in " + records + ". Ctrl+C stops.");
                new ManualResetEvent(false).WaitOne();
            }
        }
    }
}
