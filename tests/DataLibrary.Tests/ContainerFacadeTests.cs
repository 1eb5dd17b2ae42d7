using System;
using System.Collections.Generic;
using System.IO;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Data.Model.Exceptions;
using Xunit;

namespace DataLibrary.Tests
{
    /// <summary>
    /// The container's jobs on an attached storage that is not loaded: the element operations keep
    /// memory and disk in step without its database (SystemDatabaseTests opens one).
    /// </summary>
    public class ContainerFacadeTests : IDisposable
    {
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), "DataLibraryTests-" + Guid.NewGuid().ToString("N"));
        private readonly ContainerFacade mFacade = new ContainerFacade();
        private readonly List<string> mEvents = new List<string>();
        private readonly DataStorage mStorage;

        public ContainerFacadeTests()
        {
            Directory.CreateDirectory(mFolder);
            mStorage = mFacade.AttachStorage("Sys", "system", Path.Combine(mFolder, "Sys.s1s"), "*_*_*");
            mFacade.ElementInserting += (s, e) => mEvents.Add("Inserting " + e.Content.Name);
            mFacade.ElementInserted += (s, e) => mEvents.Add("Inserted " + e.Content.Name + (e.Canceled ? " canceled" : ""));
            mFacade.ElementDeleting += (s, e) => mEvents.Add("Deleting " + e.Content.Name);
            mFacade.ElementDeleted += (s, e) => mEvents.Add("Deleted " + e.Content.Name);
            mFacade.ElementUpdated += (s, e) => mEvents.Add("Updated " + e.Element.Name);
        }

        public void Dispose()
        {
            Directory.Delete(mFolder, true);
        }

        private string DataPath(string relative)
        {
            // The element paths are built with backslashes (MONO_IOMAP maps them on Linux).
            return Path.Combine(mFolder, @"Sys_s1s\" + relative);
        }

        private DataFileFolder NewUserDataFolder(string name)
        {
            return new DataFileFolder(-1, (int)FileFolderEnum.UserDataFolder, name, name, string.Empty, string.Empty, null);
        }

        [Fact]
        public void AttachStorage_AddsTheStorageOnceByNameAndByPath()
        {
            var created = new List<IElement>();
            mFacade.StorageCreated += (s, e) => created.Add(e.Content);
            mFacade.RemoveStorage(mStorage);

            DataStorage storage = mFacade.AttachStorage("Sys", "system", Path.Combine(mFolder, "Sys.s1s"), "*_*_*");

            Assert.Same(storage, Assert.Single(mFacade.Container.Elements));
            Assert.Same(mFacade.Container, storage.Parent);
            Assert.False(storage.IsLoaded);
            Assert.Equal(new IElement[] { storage }, created);
            Assert.Throws<ElementExistException>(() => mFacade.AttachStorage("SYS", "", Path.Combine(mFolder, "Other.s1s"), "*_*_*"));
            Assert.Throws<FileExistException>(() => mFacade.AttachStorage("Other", "", Path.Combine(mFolder, "Sys.s1s"), "*_*_*"));
        }

        [Fact]
        public void LoadStorage_OfAMovedFile_ThrowsFileNotExistAndLeavesItUnloaded()
        {
            bool loading = false;
            mFacade.StorageLoading += (s, e) => loading = true;

            FileNotExistException ex = Assert.Throws<FileNotExistException>(() => mFacade.LoadStorage(mStorage));

            Assert.Equal(mStorage.Path, ex.Path);
            Assert.False(loading);
            Assert.False(mStorage.IsLoaded);
        }

        [Fact]
        public void RemoveStorageAndClear_TakeTheStoragesOutOfTheContainer()
        {
            var removed = new List<IElement>();
            mFacade.StorageRemoved += (s, e) => removed.Add(e.Content);

            mFacade.RemoveStorage(mStorage);
            Assert.Empty(mFacade.Container.Elements);

            DataStorage other = mFacade.AttachStorage("Other", "", Path.Combine(mFolder, "Other.s1s"), "*_*_*");
            mFacade.Clear();

            Assert.Empty(mFacade.Container.Elements);
            Assert.Equal(new IElement[] { mStorage, other }, removed);
        }

        [Fact]
        public void Insert_AddsTheTreeWithItsFoldersAndFindsItByPath()
        {
            DataSubStation station = new DataSubStation(-1, "S1", null);
            DataFileFolder folder = NewUserDataFolder("Notes");
            station.Elements.Add(folder);

            mFacade.Insert(station, mStorage);

            Assert.Same(station, Assert.Single(mStorage.Elements));
            Assert.True(Directory.Exists(DataPath(@"S1\Notes")));
            Assert.Equal(new[] { "Inserting S1", "Inserted S1" }, mEvents);
            Assert.True(mFacade.Contains(folder));
            Assert.False(mFacade.Contains(new DataSubStation(-1, "S2", null)));
            Assert.Equal(DataPath(@"S1\Notes"), mFacade.GetFullPath(folder));
            Assert.Same(folder, mFacade.FindByPath(DataPath(@"S1\Notes")));
            Assert.Null(mFacade.FindByPath(DataPath("S2")));
        }

        [Fact]
        public void Insert_OfATakenName_AsksForAnotherNameOrIsCanceled()
        {
            mFacade.Insert(new DataSubStation(-1, "S1", null), mStorage);
            mEvents.Clear();
            var answers = new Queue<string>(new[] { "s1", "S2", null });
            mFacade.ElementExists += (s, e) =>
            {
                string name = answers.Dequeue();
                if (name == null)
                    e.Canceled = true;
                else
                    e.Name = name;
            };

            // "s1" clashes too (names compare without case), so the container asks again.
            DataSubStation renamed = new DataSubStation(-1, "S1", null);
            mFacade.Insert(renamed, mStorage);
            DataSubStation refused = new DataSubStation(-1, "S2", null);
            mFacade.Insert(refused, mStorage);

            Assert.Equal("S2", renamed.Name);
            Assert.Contains(renamed, mStorage.Elements);
            Assert.DoesNotContain(refused, mStorage.Elements);
            Assert.Equal(2, mStorage.Elements.Count);
            Assert.Equal(new[] { "Inserting S1", "Inserted S2", "Inserting S2", "Inserted S2 canceled" }, mEvents);
        }

        [Fact]
        public void Insert_CanceledByAHandler_LeavesTreeAndDiskAlone()
        {
            mFacade.ElementInserting += (s, e) => e.Canceled = true;

            mFacade.Insert(new DataSubStation(-1, "S1", null), mStorage);

            Assert.Empty(mStorage.Elements);
            Assert.False(Directory.Exists(DataPath("S1")));
            Assert.Equal(new[] { "Inserting S1", "Inserted S1 canceled" }, mEvents);
        }

        [Fact]
        public void Delete_RemovesTheElementAndItsFileAndPassesTheDefaultOn()
        {
            DataFileFolder folder = NewUserDataFolder("Notes");
            mFacade.Insert(folder, mStorage);
            DataFile first = new DataFile(-1, "a.txt", folder) { IsDefault = true };
            DataFile second = new DataFile(-1, "b.txt", folder);
            mFacade.Insert(first, folder);
            mFacade.Insert(second, folder);
            File.WriteAllText(mFacade.GetFullPath(first), "a");
            mEvents.Clear();

            mFacade.Delete(first);

            Assert.Same(second, Assert.Single(folder.Elements));
            Assert.False(File.Exists(DataPath(@"Notes\a.txt")));
            Assert.True(second.IsDefault);
            Assert.Same(second, mFacade.GetDefaultElement(folder));
            Assert.Equal(new[] { "Deleting a.txt", "Updated b.txt", "Deleted a.txt" }, mEvents);
        }

        [Fact]
        public void Move_CarriesTheFolderToTheNewParent()
        {
            DataSubStation s1 = new DataSubStation(-1, "S1", null);
            DataSubStation s2 = new DataSubStation(-1, "S2", null);
            mFacade.Insert(s1, mStorage);
            mFacade.Insert(s2, mStorage);
            DataFileFolder folder = NewUserDataFolder("Notes");
            mFacade.Insert(folder, s1);
            File.WriteAllText(DataPath(@"S1\Notes\n.txt"), "n");
            mEvents.Clear();

            IElement moved = mFacade.Move(folder, s2);

            Assert.Same(folder, moved);
            Assert.Same(s2, folder.Parent);
            Assert.Empty(s1.Elements);
            Assert.True(File.Exists(DataPath(@"S2\Notes\n.txt")));
            Assert.False(Directory.Exists(DataPath(@"S1\Notes")));
            Assert.Equal(new[] { "Deleting Notes", "Deleted Notes", "Inserted Notes" }, mEvents);
        }

        [Fact]
        public void Copy_CopiesTheElementWithItsFilesUnderTheNewParent()
        {
            DataSubStation s1 = new DataSubStation(-1, "S1", null);
            DataSubStation s2 = new DataSubStation(-1, "S2", null);
            mFacade.Insert(s1, mStorage);
            mFacade.Insert(s2, mStorage);
            DataFileFolder folder = NewUserDataFolder("Notes");
            mFacade.Insert(folder, s1);
            mFacade.Insert(new DataFile(-1, "n.txt", folder), folder);
            File.WriteAllText(DataPath(@"S1\Notes\n.txt"), "n");

            IElement copy = mFacade.Copy(folder, s2);

            Assert.NotSame(folder, copy);
            Assert.Same(copy, Assert.Single(s2.Elements));
            Assert.Equal("n.txt", Assert.Single(copy.Elements).Name);
            Assert.Equal("n", File.ReadAllText(DataPath(@"S2\Notes\n.txt")));
            Assert.Single(folder.Elements);
        }

        [Fact]
        public void Update_WithANewName_RenamesTheFolderOnDisk()
        {
            DataSubStation station = new DataSubStation(-1, "S1", null);
            mFacade.Insert(station, mStorage);
            DataSubStation shadow = (DataSubStation)station.Clone();
            mEvents.Clear();

            station.Name = "North";
            mFacade.Update(shadow, station);

            Assert.True(Directory.Exists(DataPath("North")));
            Assert.False(Directory.Exists(DataPath("S1")));
            Assert.Equal(new[] { "Updated North" }, mEvents);
        }

        [Fact]
        public void RenameStorage_RenamesFileAndFolderOrPutsTheFileBack()
        {
            File.WriteAllText(mStorage.Path, "db");
            mFacade.Insert(new DataSubStation(-1, "S1", null), mStorage);

            Assert.True(mFacade.RenameStorage(mStorage, "Plant"));

            Assert.Equal(Path.Combine(mFolder, "Plant.s1s"), mStorage.Path);
            Assert.Equal("Plant", mStorage.Name);
            Assert.True(File.Exists(mStorage.Path));
            Assert.True(Directory.Exists(Path.Combine(mFolder, @"Plant_s1s\S1")));

            // the folder can't follow: a folder of the new name is there already
            Directory.CreateDirectory(Path.Combine(mFolder, "Taken_s1s"));
            Assert.False(mFacade.RenameStorage(mStorage, "Taken"));

            Assert.Equal(Path.Combine(mFolder, "Plant.s1s"), mStorage.Path);
            Assert.Equal("Plant", mStorage.Name);
            Assert.True(File.Exists(mStorage.Path));
            Assert.False(File.Exists(Path.Combine(mFolder, "Taken.s1s")));
        }

        [Fact]
        public void ChangeDefaultElement_MovesTheFlagAndRefusesTheSameElement()
        {
            DataFileFolder folder = NewUserDataFolder("Notes");
            mFacade.Insert(folder, mStorage);
            DataFile first = new DataFile(-1, "a.txt", folder) { IsDefault = true };
            DataFile second = new DataFile(-1, "b.txt", folder);
            mFacade.Insert(first, folder);
            mFacade.Insert(second, folder);

            Assert.True(mFacade.ChangeDefaultElement(first, second));
            Assert.False(mFacade.ChangeDefaultElement(second, second));

            Assert.False(first.IsDefault);
            Assert.True(second.IsDefault);
            Assert.Same(first, mFacade.GetNextDefaultElement(second));
        }
    }
}
