using System;
using System.Collections.Generic;
using System.IO;
using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate;
using SesuContracts;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class UpdateManagerPersistentTests
    {
        private static ISesuUpdate Update(string id)
        {
            return new BaseUpdate(new UpdateDescription { Id = id, Title = id, ProductCode = Guid.NewGuid().ToString(), ProductVersion = "1.0" });
        }

        [Fact]
        public void HistoriesAreSavedCompressedAndReadBack()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ISesuUpdate first = Update("first");
                ISesuUpdate second = Update("second");
                UpdateManagerPersistent.ClearUpdateHistories();
                UpdateManagerPersistent.RefreshUpdateHistories(new List<ISesuUpdate> { first, second });
                UpdateManagerPersistent.SetHiddenState(second, true);
                UpdateManagerPersistent.SetDownloadProgress(first, "/tmp/first.exe", 100, 4096, false);
                UpdateManagerPersistent.AddUnmanagedProductVersion(new ProductDescription { Code = Guid.Empty, Version = "3.0A", DisplayName = "Old" });
                UpdateManagerPersistent.Save();

                Assert.True(File.Exists(Path.Combine(UpdateManagerPersistent.XmlFileDirectory, UpdateManagerPersistent.CompressedFileName)));
                Assert.False(File.Exists(Path.Combine(UpdateManagerPersistent.XmlFileDirectory, UpdateManagerPersistent.DecompressedFileName)));

                UpdateManagerPersistent.ClearUpdateHistories();
                UpdateManagerPersistent.Load();

                Assert.True(UpdateManagerPersistent.IsNew(first));
                Assert.False(UpdateManagerPersistent.IsHidden(first));
                Assert.True(UpdateManagerPersistent.IsHidden(second));
                Assert.Equal("/tmp/first.exe", UpdateManagerPersistent.GetLastSuccessfulDownloadPath(first));
                Assert.Equal(4096, UpdateManagerPersistent.GetUpdateHistory(first).BytesDownloaded);
                Assert.True(UpdateManagerPersistent.IsProductVersionUnmanaged(new ProductDescription { Code = Guid.Empty, Version = "3.0a" }));
            }
        }

        [Fact]
        public void HistoryOfAnUpdateNoLongerFetchedIsDroppedAfterTheLimit()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ISesuUpdate gone = Update("gone");
                UpdateManagerPersistent.ClearUpdateHistories();
                UpdateManagerPersistent.RefreshUpdateHistories(new List<ISesuUpdate> { gone });
                for (int i = 0; i < UpdateManagerPersistent.MaxNumberNotFetchedDuringChecks; i++)
                {
                    UpdateManagerPersistent.RefreshUpdateHistories(new List<ISesuUpdate>());
                }
                Assert.NotNull(UpdateManagerPersistent.GetUpdateHistory(gone));
                UpdateManagerPersistent.RefreshUpdateHistories(new List<ISesuUpdate>());
                Assert.Null(UpdateManagerPersistent.GetUpdateHistory(gone));
            }
        }

        [Fact]
        public void ImplicitDownloadStopsAtTheErrorLevels()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                ISesuUpdate update = Update("failing");
                UpdateManagerPersistent.ClearUpdateHistories();
                UpdateManagerPersistent.RefreshUpdateHistories(new List<ISesuUpdate> { update });
                UpdateManagerPersistent.ReduceImplicitDownloadErrorLevelsForUnitTestsOnly();
                bool level1, level2;
                UpdateManagerPersistent.IncreaseImplicitDownloadErrors(update, out level1, out level2);
                Assert.True(UpdateManagerPersistent.IsAllowedForImplicitDownload(update));
                UpdateManagerPersistent.IncreaseImplicitDownloadErrors(update, out level1, out level2);
                Assert.True(level1);
                Assert.False(UpdateManagerPersistent.IsAllowedForImplicitDownload(update));
                UpdateManagerPersistent.ResetAllImplicitDownloadErrors();
                Assert.True(UpdateManagerPersistent.IsAllowedForImplicitDownload(update));
            }
        }
    }
}
