// Stands in for the remote web API that the LorsaTro.Server provider (part 003) sends its SQL to:
// runs the stand-in server until Ctrl+C.
using System;
using System.Threading;

namespace LorsaTroServerApi
{
    public static class Program
    {
        /// <summary>
        /// LorsaTroServerApi.exe [dataDirectory [port]]: the data directory defaults to
        /// "LorsaTroServerData" in the current directory, the port to a free one. The first line
        /// written is the address to give the provider as its server name.
        /// </summary>
        public static int Main(string[] args)
        {
            string dataDirectory = args.Length > 0 ? args[0] : "LorsaTroServerData";
            int port = args.Length > 1 ? int.Parse(args[1]) : 0;
            var stopped = new ManualResetEvent(false);
            using (var server = new ApiServer(dataDirectory, port))
            {
                server.Start();
                Console.WriteLine(server.Address);
                Console.Out.Flush();
                Console.CancelKeyPress += (sender, e) =>
                {
                    e.Cancel = true;
                    stopped.Set();
                };
                stopped.WaitOne();
            }

            return 0;
        }
    }
}
