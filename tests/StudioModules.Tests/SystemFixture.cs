using System;
using System.IO;
using System.Linq;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace StudioModules.Tests
{
    /// <summary>
    /// A new system (a storage database made by the container) with the general and device modules
    /// installed as the shell installs them; Reopen closes and loads it again from its database.
    /// </summary>
    internal sealed class SystemFixture : IDisposable
    {
        private readonly string mFolder = TestEnvironment.NewTempFolder();
        private readonly Studio.View.Module.General.ViewModule mGeneral = new Studio.View.Module.General.ViewModule();
        private readonly Studio.View.Module.Device.DeviceModule mDevice = new Studio.View.Module.Device.DeviceModule();

        private readonly Studio.View.Panel.Explorer.PanelModule mExplorer;

        /// <summary>
        /// As the shell: the explorer panel and the modules, then the system; each fixture has a
        /// container of its own, so the explorers of earlier tests see none of its events.
        /// </summary>
        public SystemFixture()
        {
            TestEnvironment.InitDrivers();
            TestEnvironment.Facade.MainContainer = new ContainerFacade { AppVersion = "5.1.0.0" };
            mExplorer = new Studio.View.Panel.Explorer.PanelModule();
            mExplorer.Initialize();
            mExplorer.Install();
            // the shell's module list, where the explorer and the properties panel find the general module
            Studio.View.Library.Classes.ViewModulesCollection.Instance.Add(mGeneral);
            mGeneral.Install();
            mDevice.Install();
            Storage = Container.CreateStorage("Plant", string.Empty, Path.Combine(mFolder, "Plant.s1s"), "*_*_*");
            Container.LoadStorage(Storage);
        }

        public IContainerFacade Container
        {
            get { return TestEnvironment.Facade.MainContainer; }
        }

        public DataStorage Storage { get; private set; }

        public void Select(IElement element)
        {
            TestEnvironment.Facade.SelectedElement = TestEnvironment.Facade.CreateProxy(element);
        }

        public DataSubStation AddSubstation(string name)
        {
            DataSubStation station = new DataSubStation(-1, name, string.Empty, Storage);
            Container.Insert(station, Storage);
            return station;
        }

        /// <summary>The element at a path of names below the storage.</summary>
        public IElement Find(string path)
        {
            IElement element = Storage;
            foreach (string name in path.Split('/'))
                element = element.Elements.Cast<IElement>().Single(e => e.Name == name);
            return element;
        }

        /// <summary>Closes the system and loads it again from its database.</summary>
        public void Reopen()
        {
            TestEnvironment.Facade.SelectedElement = null;
            Container.UnloadStorage(Storage);
            Xunit.Assert.Empty(Storage.Elements);
            Container.LoadStorage(Storage);
        }

        /// <summary>
        /// Uninstalls the explorer; the program does so only on exit, so its presenter's selection
        /// handler on the shared facade goes too.
        /// </summary>
        private static void Close(Studio.View.Panel.Explorer.PanelModule explorer)
        {
            explorer.Uninstall();
            var field = typeof(Studio.Data.Facade.DataFacade).GetField("SelectionChanged", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            var handlers = (Delegate)field.GetValue(TestEnvironment.Facade);
            foreach (Delegate handler in handlers?.GetInvocationList() ?? new Delegate[0])
            {
                if (handler.Target is Studio.View.Panel.Explorer.PanelExplorerPresenter)
                    handlers = Delegate.Remove(handlers, handler);
            }
            field.SetValue(TestEnvironment.Facade, handlers);
        }

        public void Dispose()
        {
            TestEnvironment.Facade.SelectedElement = null;
            mDevice.Uninstall();
            mGeneral.Uninstall();
            // the shell keeps its one general module to the end; a collected one would release the shared facade
            GC.SuppressFinalize(mGeneral);
            Studio.View.Library.Classes.ViewModulesCollection.Instance.Remove(mGeneral);
            Close(mExplorer);
            Container.RemoveStorage(Storage);
        }
    }
}
