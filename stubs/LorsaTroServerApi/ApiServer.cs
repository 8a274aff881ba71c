// Stands in for the remote web API that the LorsaTro.Server provider (part 003) sends its SQL to:
// an HTTP server on 127.0.0.1 that answers POST api/database/ExecuteNonQuery, ExecuteScalar and
// ExecuteReader, running each query on a local SQLite file (see DatabaseController).
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace LorsaTroServerApi
{
    /// <summary>
    /// The web API stand-in. Address is what the provider takes as its server name (the
    /// "Data Source" of its connection string); each database name the provider sends is a
    /// SQLite file in DataDirectory.
    /// </summary>
    public class ApiServer : IDisposable
    {
        private const string RoutePrefix = "/api/database/";

        private readonly HttpListener listener;
        private readonly DatabaseController controller;
        private Thread listenThread;

        /// <param name="dataDirectory">Folder holding one SQLite file per database name; made when missing.</param>
        /// <param name="port">Port on 127.0.0.1; 0 takes a free one.</param>
        public ApiServer(string dataDirectory, int port = 0)
        {
            DataDirectory = Path.GetFullPath(dataDirectory);
            Directory.CreateDirectory(DataDirectory);
            Port = port == 0 ? FreePort() : port;
            controller = new DatabaseController(DataDirectory);
            listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + Port + "/");
        }

        public string DataDirectory { get; }

        public int Port { get; }

        /// <summary>
        /// "127.0.0.1:port": the server name to give the provider.
        /// </summary>
        public string Address
        {
            get
            {
                return "127.0.0.1:" + Port;
            }
        }

        public void Start()
        {
            listener.Start();
            listenThread = new Thread(Listen) { IsBackground = true, Name = "LorsaTroServerApi" };
            listenThread.Start();
        }

        public void Stop()
        {
            if (listener.IsListening)
            {
                listener.Stop();
            }
        }

        public void Dispose()
        {
            Stop();
            listener.Close();
        }

        private static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private void Listen()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    // The listener was stopped.
                    return;
                }

                ThreadPool.QueueUserWorkItem(state => Answer((HttpListenerContext)state), context);
            }
        }

        private void Answer(HttpListenerContext context)
        {
            HttpListenerResponse response = context.Response;
            int status;
            string body;
            try
            {
                string path = context.Request.Url.AbsolutePath;
                if (context.Request.HttpMethod != "POST" || !path.StartsWith(RoutePrefix, StringComparison.OrdinalIgnoreCase))
                {
                    status = 404;
                    body = Newtonsoft.Json.JsonConvert.SerializeObject("Not found: " + context.Request.HttpMethod + " " + path);
                }
                else
                {
                    string requestBody;
                    using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    {
                        requestBody = reader.ReadToEnd();
                    }

                    body = controller.Execute(path.Substring(RoutePrefix.Length).TrimEnd('/'), requestBody);
                    status = body == null ? 404 : 200;
                    if (body == null)
                    {
                        body = Newtonsoft.Json.JsonConvert.SerializeObject("Not found: " + path);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("LorsaTroServerApi: " + ex.Message);
                status = 500;
                body = Newtonsoft.Json.JsonConvert.SerializeObject(ex.Message);
            }

            try
            {
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                response.StatusCode = status;
                response.ContentType = "application/json; charset=utf-8";
                response.ContentLength64 = bytes.Length;
                response.OutputStream.Write(bytes, 0, bytes.Length);
                response.OutputStream.Close();
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("LorsaTroServerApi: " + ex.Message);
            }
        }
    }
}
