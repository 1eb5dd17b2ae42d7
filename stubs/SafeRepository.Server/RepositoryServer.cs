using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

// Stand-in for the safe repository web server (the maker's online document service, which can't be
// had): a small HTTP server on 127.0.0.1 answering the calls of the repository client (033) that the
// program makes: log in, the user, the token check, a product's document list and tags, upload and
// download. One user, given on the command line; documents kept in memory; every call but the login
// needs the token the login handed out.
namespace SafeRepository.Server
{
    public sealed class RepositoryServer : IDisposable
    {
        /// <summary>
        /// Serves until the process ends: mono SafeRepository.Server.exe &lt;port&gt; &lt;login&gt; &lt;password&gt;
        /// </summary>
        public static int Main(string[] args)
        {
            int port;
            if (args.Length != 3 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: mono SafeRepository.Server.exe <port> <login> <password>");
                return 1;
            }
            using (RepositoryServer server = new RepositoryServer(port, args[1], args[2]))
            {
                Console.WriteLine("Safe repository on " + server.Prefix + " (the client's SafeRepositoryWebAPIUrl: " + server.Prefix.TrimEnd('/') + ")");
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }

        public readonly string Prefix;

        private class Document
        {
            public string Id, ProductRef, Serial, Name;
            public string[] Tags;
            public byte[] Bytes;
            public DateTime Created;
        }

        private readonly HttpListener listener = new HttpListener();
        private readonly List<Document> documents = new List<Document>();
        private readonly Thread thread;
        private readonly string login, password;
        private string token;

        public RepositoryServer(int port, string login, string password)
        {
            this.login = login;
            this.password = password;
            Prefix = "http://127.0.0.1:" + port + "/sr/";
            listener.Prefixes.Add(Prefix);
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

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
                    Console.WriteLine(context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery);
                    Handle(context.Request, context.Response);
                }
                catch (Exception ex)
                {
                    Reply(context.Response, HttpStatusCode.InternalServerError, ex.Message);
                }
            }
        }

        private void Handle(HttpListenerRequest request, HttpListenerResponse response)
        {
            string route = request.Url.AbsolutePath.Substring(new Uri(Prefix).AbsolutePath.Length);
            byte[] body;
            using (var memory = new MemoryStream())
            {
                request.InputStream.CopyTo(memory);
                body = memory.ToArray();
            }

            if (route == "Auth/Login" && request.HttpMethod == "POST")
            {
                var given = JObject.Parse(Encoding.UTF8.GetString(body));
                if ((string)given["Login"] != login || (string)given["Password"] != password)
                {
                    Reply(response, HttpStatusCode.Unauthorized, "\"Bad credentials\"");
                    return;
                }
                token = Guid.NewGuid().ToString("N");
                Reply(response, HttpStatusCode.OK, JsonConvert.SerializeObject(token));
                return;
            }
            if (token == null || request.Headers["Authorization"] != token)
            {
                Reply(response, HttpStatusCode.Unauthorized, "\"Not logged in\"");
                return;
            }

            var query = request.QueryString;
            string[] parts = route.Split('/');
            if (route == "Auth/IsTokenActive")
            {
                Reply(response, HttpStatusCode.OK, "true");
            }
            else if (route == "User/Get")
            {
                Reply(response, HttpStatusCode.OK, JsonConvert.SerializeObject(new { FirstName = login, LastName = string.Empty, Email = login }));
            }
            else if (route == "Document/ListSpecific")
            {
                var found = documents.Where(d => d.ProductRef == query["productRef"] && d.Serial == query["productSerialNumber"])
                    .Select(d => new { d.Id, d.Name, Extension = Path.GetExtension(d.Name), Size = d.Bytes.Length, Version = "1", CreationDate = d.Created, LastModificationDate = d.Created });
                Reply(response, HttpStatusCode.OK, JsonConvert.SerializeObject(found));
            }
            else if (parts.Length == 3 && parts[0] == "Document" && parts[2] == "Tags")
            {
                Reply(response, HttpStatusCode.OK, JsonConvert.SerializeObject(documents.Single(d => d.Id == parts[1]).Tags));
            }
            else if (route == "Document/Post" && request.HttpMethod == "POST")
            {
                var document = new Document
                {
                    Id = Guid.NewGuid().ToString("N"),
                    ProductRef = query["productRef"],
                    Serial = query["productSerialNumber"],
                    Tags = query.GetValues("tags") ?? new string[0],
                    Created = DateTime.Now
                };
                ReadUploadedFile(request.ContentType, body, document);
                documents.Add(document);
                Reply(response, HttpStatusCode.OK, JsonConvert.SerializeObject(new[] { document.Id }));
            }
            else if (route == "Document/DownloadDocuments")
            {
                var document = documents.Single(d => d.Id == query["documentIds"]);
                response.StatusCode = 200;
                response.OutputStream.Write(document.Bytes, 0, document.Bytes.Length);
                response.Close();
            }
            else
            {
                Reply(response, HttpStatusCode.NotFound, "\"No such route\"");
            }
        }

        /// <summary>Takes the file name and bytes of the first part of a multipart/form-data body.</summary>
        private static void ReadUploadedFile(string contentType, byte[] body, Document document)
        {
            string boundary = "--" + contentType.Substring(contentType.IndexOf("boundary=") + 9).Trim('"');
            var latin1 = Encoding.GetEncoding(28591);
            string text = latin1.GetString(body);
            int partStart = text.IndexOf(boundary) + boundary.Length;
            int headersEnd = text.IndexOf("\r\n\r\n", partStart);
            string headers = text.Substring(partStart, headersEnd - partStart);
            int nameStart = headers.IndexOf("filename=\"") + 10;
            document.Name = headers.Substring(nameStart, headers.IndexOf('"', nameStart) - nameStart);
            int dataStart = headersEnd + 4;
            int dataEnd = text.IndexOf("\r\n" + boundary, dataStart);
            document.Bytes = latin1.GetBytes(text.Substring(dataStart, dataEnd - dataStart));
        }

        private static void Reply(HttpListenerResponse response, HttpStatusCode status, string json)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(json);
            response.StatusCode = (int)status;
            response.ContentType = "application/json";
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }
    }
}
