// Stand-in for the content server that the GarsaVik client library (004) talks to, which can't
// be had: answers the client's SOAP calls (RPC/encoded, SOAPAction "") on
// http://127.0.0.1:<port>/content/ws/<Service>, and the sign-in page
// /content/app/explorerPage.jspx with a session cookie. Its content comes from the data file it
// is started with, and every change is written back to that file.
//     mono ContentServer.exe <data file> [port]
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace ContentServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: ContentServer.exe <data file> [port]");
                return 2;
            }
            int port = args.Length > 1 ? int.Parse(args[1]) : 8900;
            Start(args[0], port);
            Console.WriteLine("listening on http://127.0.0.1:" + port + "/");
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        /// <summary>Serves the data file on 127.0.0.1:port until the listener is stopped.</summary>
        public static HttpListener Start(string dataFile, int port)
        {
            Services services = new Services(new Store(dataFile));
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = listener.GetContext(); }
                    catch (Exception) { break; }
                    lock (services) Serve(services, ctx);
                }
            }) { IsBackground = true }.Start();
            return listener;
        }

        static void Serve(Services services, HttpListenerContext ctx)
        {
            string path = ctx.Request.Url.AbsolutePath, answer;
            int status = 200;
            string type = "text/xml; charset=utf-8";
            if (path == "/content/app/explorerPage.jspx")
            {
                // The sign-in page: a new session, whose token the browser keeps as a cookie.
                string token = Convert.ToBase64String(Guid.NewGuid().ToByteArray()).TrimEnd('=');
                ctx.Response.AppendHeader("Set-Cookie", "ODBSAMLToken1=" + token + "; Path=/");
                type = "text/html";
                answer = "<html><head><title>Signed in</title></head><body>Signed in.</body></html>";
                Console.WriteLine("sign-in -> " + status);
            }
            else if (ctx.Request.HttpMethod == "POST" && path.StartsWith("/content/ws/"))
            {
                string request = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
                System.Collections.Generic.Dictionary<string, object> a;
                string method = Soap.ReadRequest(request, out a);
                try
                {
                    object result = services.Call(method, a);
                    answer = Soap.Response(method, result, result != Services.NoReturn);
                }
                catch (FdkFault f)
                {
                    status = 500;
                    answer = Soap.Fault(f);
                }
                Console.WriteLine(method + " -> " + status);
            }
            else
            {
                status = 404;
                type = "text/plain";
                answer = "Not found";
            }
            byte[] bytes = Encoding.UTF8.GetBytes(answer);
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = type;
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }
}
