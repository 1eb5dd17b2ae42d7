using System;
using System.IO;
using System.Linq;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace StudioData.Tests
{
    public class ElementProxyTests
    {
        private static T Find<T>(IElement root, Func<T, bool> match) where T : class, IElement
        {
            if (root is T typed && match(typed))
                return typed;
            foreach (IElement child in root.Elements)
            {
                T found = Find(child, match);
                if (found != null)
                    return found;
            }
            return null;
        }

        [Fact]
        public void EachElementGetsItsProxyFromItsFactory()
        {
            DataStorage storage = DataModelTests.BuildSystem();
            var cases = new (IElementProxyFactory Factory, IElement Element, Type Proxy)[]
            {
                (new StorageProxyFactory(), storage, typeof(StorageProxy)),
                (new SubStationProxyFactory(), Find<DataSubStation>(storage, e => true), typeof(SubStationProxy)),
                (new VoltageLevelProxyFactory(), Find<DataVoltageLevel>(storage, e => true), typeof(VoltageLevelProxy)),
                (new BayProxyFactory(), Find<DataBay>(storage, e => true), typeof(BayProxy)),
                (new ConnectionFolderProxyFactory(), Find<DataConnectionFolder>(storage, e => true), typeof(ConnectionFolderProxy)),
                (new SettingsFolderProxyFactory(), Find<DataFileFolder>(storage, e => e.Name == "Settings"), typeof(SettingsFolderProxy)),
                (new UserDataFolderProxyFactory(), Find<DataFileFolder>(storage, e => e.IsUserDataFolder), typeof(UserDataFolderProxy)),
                (new FileProxyFactory(), Find<DataFile>(storage, e => true), typeof(SettingsFileProxy)),
            };

            foreach (var c in cases)
            {
                IElementProxy proxy = c.Factory.Create(c.Element);
                Assert.IsType(c.Proxy, proxy);
                Assert.Same(c.Element, proxy.Data);
                Assert.Equal(c.Element.Name, proxy.Name);
                // A factory makes proxies of its own element type only.
                Assert.Null(c.Factory.Create(new DataContainer()));
            }

            // Whatever no other factory takes is shown as unsupported.
            Assert.IsType<UnsupportedProxy>(new UnsupportedProxyFactory().Create(new DataContainer()));
        }

        [Fact]
        public void FactoriesAreKeyedByElementTypeAndFolderType()
        {
            Assert.Equal(typeof(DataStorage).ToString(), new StorageProxyFactory().SupportedType);
            Assert.Equal(typeof(DataFileFolder) + ",1", new SettingsFolderProxyFactory().SupportedType);
            Assert.Equal(typeof(DataFileFolder) + ",21", new UserDataFolderProxyFactory().SupportedType);
            Assert.Equal(typeof(IElement).ToString(), new UnsupportedProxyFactory().SupportedType);
        }

        [Fact]
        public void FilesOutsideTheSettingsFolderGetThePlainFileProxy()
        {
            DataStorage storage = DataModelTests.BuildSystem();
            DataFileFolder userData = Find<DataFileFolder>(storage, e => e.IsUserDataFolder);
            var notes = new DataFile(11, "notes.k3v", "", userData);
            userData.Elements.Add(notes);

            var proxy = new FileProxyFactory().Create(notes);

            Assert.IsType<FileProxy>(proxy);
            // The file lies in the folder of its parents beside the storage's database.
            Assert.Equal(Path.Combine(Path.GetDirectoryName(storage.Path), notes.FullName), ((FileProxy)proxy).Path);
        }
    }
}
