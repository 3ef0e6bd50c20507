// Stands in for the web services the program talks to, on one loopback HTTP port: the Facebook chat
// service (FacebookService.cs), the URL check service (UrlCheckService.cs) and the update service
// (UpdateService.cs). Each service takes the requests under its path prefix.
// Usage: mono WebServices.exe --port 8090 --account alice@example.com:secret:Alice --account ...
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace WebServices
{
    public static class Program
    {
        /// <summary>The command line, read by the URL check and update services.</summary>
        public static string[] Args = new string[0];

        static void Main(string[] args)
        {
            int port = 8090;
            var accounts = new List<string>();
            for (int i = 0; i + 1 < args.Length; i += 2)
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--account") accounts.Add(args[i + 1]);
            Args = args;
            Start(port, new FacebookService(accounts));
            Console.WriteLine("Listening on http://127.0.0.1:{0}/", port);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>
        /// Starts the services on the port; each request is answered on its own thread by the
        /// service with the longest matching path prefix.
        /// </summary>
        public static HttpListener Start(int port, FacebookService facebook)
        {
            var services = new Dictionary<string, Action<HttpListenerContext>>
            {
                { "/", facebook.Handle },
                { "/checkurl/", new UrlCheckService(Args).Handle },
                { "/update", new UpdateService(Args).Handle },
            };
            var listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); }
                    catch { break; }
                    new Thread(() =>
                    {
                        try
                        {
                            string path = context.Request.Url.AbsolutePath;
                            services.Where(s => path.StartsWith(s.Key)).OrderBy(s => s.Key.Length).Last().Value(context);
                        }
                        catch (Exception e) { Console.Error.WriteLine(e); }
                        finally { try { context.Response.Close(); } catch { } }
                    }) { IsBackground = true }.Start();
                }
            }) { IsBackground = true }.Start();
            return listener;
        }

        public static void Reply(HttpListenerContext context, string body, string contentType = "text/html; charset=utf-8")
        {
            byte[] data = Encoding.UTF8.GetBytes(body);
            context.Response.ContentType = contentType;
            context.Response.ContentLength64 = data.Length;
            context.Response.OutputStream.Write(data, 0, data.Length);
        }

        public static string Body(HttpListenerContext context)
        {
            using (var reader = new StreamReader(context.Request.InputStream))
                return reader.ReadToEnd();
        }
    }
}
