// Stand-in for the vendor's servers, on this machine only: GET serves the files of the root
// folder (update files, downloads; in .xml files 127.0.0.1:8765 becomes this server's own
// address); POST records the request body in <root>/received/ and answers "ok" (usage report,
// feedback).
using System;
using System.IO;
using System.Net;
using System.Text;

namespace LocalServer
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8765;
            string root = Path.GetFullPath(args.Length > 1 ? args[1] : "www");
            var listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            Console.WriteLine("Serving {0} on http://127.0.0.1:{1}/", root, port);
            while (true)
            {
                var context = listener.GetContext();
                try
                {
                    Handle(context, root);
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine(ex.Message);
                }
                finally
                {
                    context.Response.Close();
                }
            }
        }

        private static void Handle(HttpListenerContext context, string root)
        {
            string path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart('/');
            string file = Path.GetFullPath(Path.Combine(root, path));
            byte[] body;
            // Any POST path is accepted and always answered "ok"; the body is only saved to a file
            // named after the time and the last path segment, and nothing in it is read or
            // checked.
            if (context.Request.HttpMethod == "POST")
            {
                string received = Path.Combine(root, "received");
                Directory.CreateDirectory(received);
                string record = Path.Combine(received, string.Format("{0:yyyyMMdd-HHmmss-fff}-{1}.txt", DateTime.Now, Path.GetFileName(path)));
                using (var stream = File.Create(record))
                {
                    context.Request.InputStream.CopyTo(stream);
                }
                Console.WriteLine("POST /{0} -> {1}", path, record);
                body = Encoding.UTF8.GetBytes("ok");
            }
            else if (file.StartsWith(root) && File.Exists(file))
            {
                Console.WriteLine("GET /{0}", path);
                body = file.EndsWith(".xml")
                    ? Encoding.UTF8.GetBytes(File.ReadAllText(file).Replace("127.0.0.1:8765", context.Request.Url.Authority))
                    : File.ReadAllBytes(file);
            }
            else
            {
                Console.WriteLine("GET /{0} -> 404", path);
                context.Response.StatusCode = 404;
                body = Encoding.UTF8.GetBytes("not found");
            }
            context.Response.ContentLength64 = body.Length;
            context.Response.OutputStream.Write(body, 0, body.Length);
        }
    }
}
