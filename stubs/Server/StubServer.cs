// STAND-IN: the one stand-in server of the suite. The real services (the update services, Velmetor's
// server, the map tile, search and route services) can't be had here. Programs reach this process
// through the standard HTTP proxy setting (http_proxy=http://127.0.0.1:PORT), so every host name that
// the code names arrives here unchanged, as an absolute URL. Each service is a class implementing
// IService in this folder; the server finds them by reflection and asks each in turn.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace Stubs.Server
{
    /// <summary>One stand-in service: answers the requests it knows and returns false for the rest.</summary>
    public interface IService
    {
        bool Handle(HttpListenerContext context);
    }

    public class StubServer
    {
        public const int DefaultPort = 8089;
        private readonly HttpListener listener = new HttpListener();
        private readonly IService[] services;
        private Thread thread;

        /// <summary>Folder holding the services' data files (state written while running goes there too).</summary>
        public static string DataDirectory =
            Environment.GetEnvironmentVariable("STUB_DATA") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data");

        public StubServer(int port)
        {
            Port = port;
            listener.Prefixes.Add("http://*:" + port + "/");
            services = typeof(StubServer).Assembly.GetTypes()
                .Where(t => typeof(IService).IsAssignableFrom(t) && !t.IsInterface && !t.IsAbstract)
                .OrderBy(t => t.Name)
                .Select(t => (IService)Activator.CreateInstance(t)).ToArray();
        }

        public int Port { get; private set; }

        public void Start()
        {
            listener.Start();
            thread = new Thread(Loop) { IsBackground = true, Name = "StubServer" };
            thread.Start();
        }

        public void Stop()
        {
            listener.Stop();
            listener.Close();
        }

        private void Loop()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        private void Serve(HttpListenerContext context)
        {
            try
            {
                Log(context.Request.HttpMethod + " " + context.Request.Url);
                if (!services.Any(s => s.Handle(context)))
                    Reply(context, 404, "text/plain", "no stand-in service for " + context.Request.Url);
            }
            catch (Exception ex)
            {
                Log("error: " + ex);
                try { Reply(context, 500, "text/plain", ex.Message); } catch (Exception) { }
            }
        }

        public static void Log(string line)
        {
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " " + line);
        }

        public static string ReadBody(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, request.ContentEncoding ?? Encoding.UTF8))
                return reader.ReadToEnd();
        }

        public static void Reply(HttpListenerContext context, int status, string contentType, string body)
        {
            Reply(context, status, contentType, Encoding.UTF8.GetBytes(body ?? ""));
        }

        public static void Reply(HttpListenerContext context, int status, string contentType, byte[] body)
        {
            var response = context.Response;
            response.StatusCode = status;
            response.ContentType = contentType;
            response.ContentLength64 = body.Length;
            if (context.Request.HttpMethod != "HEAD")
                response.OutputStream.Write(body, 0, body.Length);
            response.Close();
        }

        public static int Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : DefaultPort;
            var server = new StubServer(port);
            server.Start();
            Log("stand-in server on port " + port + ", data in " + DataDirectory);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
