// Stand-in for the update server (the maker's online service, which can't be had): a small HTTP
// server on 127.0.0.1 that answers the agent's update queries from an update data file
// (SesuContracts.UpdateDescriptionList XML), serves the update files from a folder and stores the
// usage data sent to it.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using SesuContracts;
using SesuUtilities;

namespace JaldeMex.UpdateServer
{
    public sealed class UpdateServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly string dataFile;
        private readonly string folder;
        private readonly Thread thread;

        /// <summary>
        /// Listens on 127.0.0.1 (a free port when port is 0); dataFile holds the updates, folder
        /// the update files and the received usage data.
        /// </summary>
        public UpdateServer(string dataFile, string folder, int port = 0)
        {
            this.dataFile = dataFile;
            this.folder = folder;
            if (port == 0)
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Url = "http://127.0.0.1:" + port.ToString(CultureInfo.InvariantCulture) + "/";
            listener.Prefixes.Add(Url);
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        public string Url { get; }

        private void Serve()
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
                    return;
                }
                try
                {
                    Answer(context);
                }
                catch (Exception ex)
                {
                    Reply(context, 500, ex.Message);
                }
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string path = context.Request.Url.AbsolutePath.Trim('/');
            if (path == "updates")
            {
                AnswerUpdates(context);
            }
            else if (path.StartsWith("files/", StringComparison.Ordinal) && context.Request.HttpMethod == "GET")
            {
                string file = Path.Combine(folder, Path.GetFileName(path.Substring("files/".Length)));
                if (!File.Exists(file))
                {
                    Reply(context, 404, "No such file");
                    return;
                }
                byte[] content = File.ReadAllBytes(file);
                context.Response.ContentLength64 = content.Length;
                context.Response.OutputStream.Write(content, 0, content.Length);
                context.Response.Close();
            }
            else if (path.StartsWith("usage/", StringComparison.Ordinal) && context.Request.HttpMethod == "POST")
            {
                string body;
                using (StreamReader reader = new StreamReader(context.Request.InputStream))
                {
                    body = reader.ReadToEnd();
                }
                File.AppendAllText(Path.Combine(folder, "usage.log"), path.Substring("usage/".Length) + "\t" + body + Environment.NewLine);
                Reply(context, 200, string.Empty);
            }
            else
            {
                Reply(context, 404, "Not found");
            }
        }

        /// <summary>
        /// The updates of the data file for the product code and version asked for, in the asked
        /// language or for every language (Lcid 0).
        /// </summary>
        private void AnswerUpdates(HttpListenerContext context)
        {
            Guid code;
            if (!Guid.TryParse(context.Request.QueryString["code"], out code))
            {
                Reply(context, 400, "InvalidProductCode");
                return;
            }
            string version = context.Request.QueryString["version"];
            if (string.IsNullOrEmpty(version))
            {
                Reply(context, 400, "InvalidProductVersion");
                return;
            }
            int lcid;
            int.TryParse(context.Request.QueryString["lcid"], NumberStyles.Integer, CultureInfo.InvariantCulture, out lcid);

            UpdateDescriptionList all;
            using (FileStream stream = File.OpenRead(dataFile))
            {
                all = ContractSerializer.Read(stream);
            }
            UpdateDescriptionList answer = new UpdateDescriptionList();
            answer.Updates.AddRange(all.Updates.Where(u => Guid.Parse(u.ProductCode) == code
                && string.Equals(u.ProductVersion, version, StringComparison.OrdinalIgnoreCase)
                && (u.Lcid == 0 || u.Lcid == lcid)));

            context.Response.ContentType = "text/xml";
            ContractSerializer.Write(answer, context.Response.OutputStream);
            context.Response.Close();
        }

        private static void Reply(HttpListenerContext context, int status, string text)
        {
            context.Response.StatusCode = status;
            byte[] content = System.Text.Encoding.UTF8.GetBytes(text);
            context.Response.OutputStream.Write(content, 0, content.Length);
            context.Response.Close();
        }

        public void Dispose()
        {
            listener.Close();
        }

        /// <summary>
        /// JaldeMex.UpdateServer.exe DATAFILE FOLDER [PORT]
        /// </summary>
        public static void Main(string[] args)
        {
            using (UpdateServer server = new UpdateServer(args[0], args[1], args.Length > 2 ? int.Parse(args[2], CultureInfo.InvariantCulture) : 0))
            {
                Console.WriteLine("Update server on " + server.Url + " (Enter ends it)");
                Console.ReadLine();
            }
        }
    }
}
