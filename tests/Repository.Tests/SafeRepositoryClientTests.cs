using System;
using System.IO;
using System.Linq;
using System.Net;
using SR.Client.Contracts.Exceptions;
using SR.ClientAPI.Core;
using SR.Services.WebAPI.Contracts.Data;
using Xunit;

namespace Repository.Tests
{
    /// <summary>
    /// The repository client as the facade's SafeRepositoryManager drives it: log in and read the user,
    /// send a file to a product's repository, list it with its tags, download it back.
    /// </summary>
    [Collection("RepositoryServer")]
    public class SafeRepositoryClientTests
    {
        [Fact]
        public void LogsInUploadsListsAndDownloadsADocument()
        {
            string folder = Path.Combine(Path.GetTempPath(), "RepositoryTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string path = Path.Combine(folder, "relay.set");
            byte[] content = Enumerable.Range(0, 256).Select(i => (byte)i).ToArray();
            File.WriteAllBytes(path, content);

            using (new RepositoryServer())
            {
                var client = new SRClientDirect();

                string token = client.AuthController.Login(new UserLoginParameter { Login = "jdoe", Password = "secret" });
                Assert.False(string.IsNullOrEmpty(token));
                Assert.Equal("Jane", client.UserController.Get().FirstName);

                client.Attachment.AddDocumentForUpload(path);
                string id = client.DocumentController.Post("P145", "S0001", DocumentTarget.Product, new[] { "settings" }).Single();

                DocumentResult listed = client.DocumentController.ListSpecific("P145", "S0001", "en-GB").Single();
                Assert.Equal(id, listed.Id);
                Assert.Equal("relay.set", listed.Name);
                Assert.Equal(new[] { "settings" }, client.DocumentController.Tags(id));

                var download = client.DocumentController.DownloadDocuments(new[] { id });
                Assert.Equal(HttpStatusCode.OK, download.StatusCode);
                Assert.Equal(content, download.Content.ReadAsByteArrayAsync().Result);
            }
        }

        [Fact]
        public void RefusedLoginThrowsUnauthorizedAndLeavesCallsUnauthorized()
        {
            using (new RepositoryServer())
            {
                var client = new SRClientDirect();

                var refused = Assert.Throws<ClientApiException>(() => client.AuthController.Login(new UserLoginParameter { Login = "jdoe", Password = "wrong" }));
                Assert.Equal(HttpStatusCode.Unauthorized, refused.StatusCode);

                var notLoggedIn = Assert.Throws<ClientApiException>(() => client.UserController.Get());
                Assert.Equal(HttpStatusCode.Unauthorized, notLoggedIn.StatusCode);
            }
        }
    }
}
