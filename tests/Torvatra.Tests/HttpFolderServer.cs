using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace Torvatra.Tests
{
    /// <summary>
    /// Serves the files of a folder over HTTP on 127.0.0.1, as a data-model server does.
    /// </summary>
    public sealed class HttpFolderServer : IDisposable
    {
        private readonly HttpListener mListener = new HttpListener();
        private readonly string mFolder;

        public HttpFolderServer(string folder)
        {
            mFolder = folder;
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            Url = string.Format("http://127.0.0.1:{0}/models/", port);
            mListener.Prefixes.Add(Url);
            mListener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string Url { get; }

        private void Serve()
        {
            while (mListener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = mListener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }

                string file = Path.Combine(mFolder, Uri.UnescapeDataString(context.Request.Url.AbsolutePath.Substring("/models/".Length)));
                if (File.Exists(file))
                {
                    byte[] content = File.ReadAllBytes(file);
                    context.Response.ContentLength64 = content.Length;
                    context.Response.OutputStream.Write(content, 0, content.Length);
                }
                else
                {
                    context.Response.StatusCode = 404;
                }
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            mListener.Close();
        }
    }
}
