using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;
using SesuContracts;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class DownloadManagerTests
    {
        public DownloadManagerTests()
        {
            HiddenStrings.Ensure();
        }

        [WindowsDesktopFact]
        public void QueuedUpdatesAreDownloadedOneAfterTheOther()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                File.WriteAllBytes(Path.Combine(sandbox.Root, "a.exe"), new byte[3000]);
                File.WriteAllBytes(Path.Combine(sandbox.Root, "b.exe"), new byte[5000]);
                string downloads = Path.Combine(sandbox.Root, "downloads");
                new DownloadSettings { DownloadLocation = new DirectoryInfo(downloads) };
                using (JaldeMex.UpdateServer.UpdateServer server = new JaldeMex.UpdateServer.UpdateServer(Path.Combine(sandbox.Root, "none.xml"), sandbox.Root))
                {
                    List<ISesuUpdate> updates = new[] { "a", "b" }.Select(id => (ISesuUpdate)new BaseUpdate(new UpdateDescription
                    {
                        Id = id, Title = id, ProductCode = Guid.NewGuid().ToString(), ProductVersion = "1",
                        DownloadAddress = server.Url + "files/" + id + ".exe", DownloadSize = id == "a" ? 3000 : 5000
                    })).ToList();
                    UpdateManagerPersistent.ClearUpdateHistories();
                    UpdateManagerPersistent.RefreshUpdateHistories(updates);
                    List<UpdateViewModel> queued = updates.Select(u => new UpdateViewModel(u)).ToList();

                    ManualResetEventSlim finished = new ManualResetEventSlim();
                    EventHandler onFinished = (s, e) => finished.Set();
                    DownloadManager.AddDownloadFinishedHandler(onFinished);
                    try
                    {
                        DownloadManager.EnqueueUpdates(queued);
                        Assert.Equal(2, DownloadManager.QueuedCount());
                        Assert.All(queued, vm => Assert.True(vm.InQueue));
                        DownloadManager.StartDownloads();
                        Assert.True(finished.Wait(TimeSpan.FromSeconds(30)));
                    }
                    finally
                    {
                        DownloadManager.RemoveDownloadFinishedHandler(onFinished);
                    }

                    Assert.False(DownloadManager.HasQueuedUpdates());
                    Assert.Equal(new[] { "a", "b" }, DownloadManager.GetCompletedUpdates().Select(u => u.Id));
                    Assert.All(queued, vm => Assert.False(vm.InQueue));
                    Assert.Equal(5000, new FileInfo(Path.Combine(downloads, "b", "b.exe")).Length);
                    Assert.All(updates, u => Assert.True(UpdateManagerPersistent.IsFullyDownloaded(u)));
                }
            }
        }
    }
}
