using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate;
using Microsoft.Win32;
using SesuContracts;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class UpdateManagerTests
    {
        private sealed class Notification : INotificationSettings
        {
            public event EventHandler SettingsChanged;
            public TimeSpan Sleep = TimeSpan.FromHours(1);
            public TimeSpan SleepPeriod => Sleep;
            public TimeSpan MaxTimeToNextCheckForUpdates => TimeSpan.FromDays(1);
            public TimeSpan NewCriticalUpdatePeriod => TimeSpan.FromSeconds(15);
            public TimeSpan AvailableCriticalUpdatePeriod => TimeSpan.Zero;
            public TimeSpan NewNormalUpdatePeriod => TimeSpan.FromDays(7);
        }

        private sealed class Downloads : IDownloadSettings
        {
            public bool IsCheckedAutomaticDownload => true;
        }

        private sealed class Window : ISesuMainWindow
        {
            public int ImplicitDownloadsStarted;
            public bool IsBackgroundCheckForUpdatesAllowed() => true;
            public bool StartAllImplicitAllowedDownloads() { ImplicitDownloadsStarted++; return false; }
            public CultureInfo GetPreferredGuiCulture() => new CultureInfo(7);
            public void UnhideTestTab() { }
            public void SetForceHide(bool forceHide) { }
            public void ShowAbout() { }
            public void CheckAgainForUpdates() { }
            public void ShowWindow(bool show) { }
        }

        private static UpdateDescription Update(string id, Guid code, string severity, string instructions, int days, int lcid = 0)
        {
            return new UpdateDescription
            {
                Id = id, ProductCode = code.ToString(), ProductVersion = "2.1", ProductName = "Relay tool", Lcid = lcid,
                Severity = severity, UpdateType = "Update", AvailabilityDate = DateTime.Today.AddDays(-days),
                AdditionalInstallInstructions = instructions, Title = "Update " + id, DownloadAddress = "http://127.0.0.1/files/" + id + ".exe", DownloadSize = 10
            };
        }

        [Fact]
        public void CyclicCheckFetchesUpdatesFromTheServerAndSelectsForcedAndAutomatic()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                Guid code = Guid.NewGuid();
                Sandbox.WriteProduct(sandbox.ConfigDirectory, "relaytool.xml", code, "2.1", "Relay tool");
                string dataFile = Path.Combine(sandbox.Root, "updates.xml");
                Sandbox.WriteUpdates(dataFile,
                    Update("normal-auto", code, "Important", "1", 1),
                    Update("critical-forced", code, "Critical", "2", 5),
                    Update("other-language", code, "Important", "1", 1, 1036),
                    Update("other-product", Guid.NewGuid(), "Important", "1", 1));

                using (JaldeMex.UpdateServer.UpdateServer server = new JaldeMex.UpdateServer.UpdateServer(dataFile, sandbox.Root))
                {
                    using (RegistryKey key = Registry.CurrentUser.CreateSubKey(SesuBrick.Constants.RegistryPath))
                    {
                        key.SetValue(SesuConnect.ServerUrlValueName, server.Url);
                    }
                    Window window = new Window();
                    UpdateManager.MainWindow = window;
                    UpdateManagerPersistent.ResetLastInfoTimesAndSave();
                    InformOnUpdateKind? informed = null;
                    ManualResetEventSlim done = new ManualResetEventSlim();
                    EventHandler<InformOnUpdateEventArgs> onInform = (s, e) => { informed = informed ?? e.Kind; done.Set(); };
                    UpdateManager.InformOnUpdate += onInform;
                    try
                    {
                        // The first tick of the cyclic timer starts the check.
                        UpdateManager.StartCyclicCheckForUpdates(new Notification { Sleep = TimeSpan.FromMilliseconds(100) }, new Downloads());
                        Assert.True(done.Wait(TimeSpan.FromSeconds(30)), UpdateManager.LastCheckForUpdatesError);
                    }
                    finally
                    {
                        if (UpdateManager.IsCyclicTimerActive)
                        {
                            UpdateManager.ToggleCyclicTimer();
                        }
                        UpdateManager.InformOnUpdate -= onInform;
                        ConfigDirWatcher.StopWatchingForUnitTestsOnly();
                    }

                    Assert.Equal(CheckForUpdatesResult.Succeeded, UpdateManager.LastCheckForUpdatesResult);
                    Assert.Equal(InformOnUpdateKind.InformOnNewCritical | InformOnUpdateKind.InformOnNewNormal, informed);
                    Assert.True(window.ImplicitDownloadsStarted >= 1);
                    // Critical first, then the rest; only this product's updates in the asked language.
                    Assert.Equal(new[] { "critical-forced", "normal-auto" }, UpdateManager.AvailableUpdates.Select(u => u.Id));
                    Assert.Equal("critical-forced", UpdateManager.GetForcedUpdateFromCollection(UpdateManager.AvailableUpdates).Id);

                    // The automatic update is only chosen once it has been downloaded completely.
                    Assert.Null(UpdateManager.GetAutomaticUpdateFromCollection(UpdateManager.AvailableUpdates));
                    ISesuUpdate automatic = UpdateManager.AvailableUpdates.Single(u => u.Id == "normal-auto");
                    UpdateManagerPersistent.SetDownloadProgress(automatic, Path.Combine(sandbox.Root, "normal-auto.exe"), 100, 10, false);
                    UpdateManagerPersistent.Save();
                    Assert.Equal("normal-auto", UpdateManager.GetAutomaticUpdateFromCollection(UpdateManager.AvailableUpdates).Id);
                }
            }
        }

        [Fact]
        public void CheckAgainstAnUnreachableServerFailsWithNoConnectionAndKeepsTheLists()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                Sandbox.WriteProduct(sandbox.ConfigDirectory, "relaytool.xml", Guid.NewGuid(), "2.1", "Relay tool");
                string url;
                using (JaldeMex.UpdateServer.UpdateServer server = new JaldeMex.UpdateServer.UpdateServer(Path.Combine(sandbox.Root, "updates.xml"), sandbox.Root))
                {
                    url = server.Url;
                }
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(SesuBrick.Constants.RegistryPath))
                {
                    key.SetValue(SesuConnect.ServerUrlValueName, url);
                }
                UpdateManager.MainWindow = new Window();
                UpdateManagerPersistent.ResetLastInfoTimesAndSave();
                var before = UpdateManager.AvailableUpdates;
                ManualResetEventSlim stopped = new ManualResetEventSlim();
                EventHandler<StartOrStopCheckForUpdatesEventArgs> onStop = (s, e) => { if (e.WasStopped) stopped.Set(); };
                UpdateManager.StartOrStopCheckForUpdates += onStop;
                try
                {
                    UpdateManager.FireCyclicCheckTimerElapsed(new Notification(), new Downloads());
                    Assert.True(stopped.Wait(TimeSpan.FromSeconds(30)));
                }
                finally
                {
                    UpdateManager.StartOrStopCheckForUpdates -= onStop;
                    ConfigDirWatcher.StopWatchingForUnitTestsOnly();
                }

                Assert.Equal(CheckForUpdatesResult.NoConnection, UpdateManager.LastCheckForUpdatesResult);
                Assert.StartsWith("NoConnection", UpdateManager.LastCheckForUpdatesError);
                Assert.Same(before, UpdateManager.AvailableUpdates);
            }
        }
    }
}
