using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Panel.Search;
using Xunit;

namespace DataLibrary.Tests
{
    /// <summary>
    /// 121: the search panel runs its background search over the facade's main container.
    /// </summary>
    public class SearchPanelTests
    {
        private static readonly DataFacade Facade = new DataFacade();

        static SearchPanelTests()
        {
            ServicesManager.RegisterService(typeof(IDataFacade), Facade);
        }

        private static void WaitFor(Func<bool> condition)
        {
            DateTime end = DateTime.Now.AddSeconds(20);
            while (!condition() && DateTime.Now < end)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            Assert.True(condition());
        }

        [Fact]
        public void SearchPanel_FindsElementNamesAndDescriptionsInTheSystemTree()
        {
            string folder = Path.Combine(Path.GetTempPath(), "DataLibraryTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            IContainerFacade container = Facade.MainContainer;
            DataStorage storage = container.AttachStorage("Plant", string.Empty, Path.Combine(folder, "Plant.mda"), "*_*_*");
            try
            {
                DataSubStation north = new DataSubStation(-1, "North Feeder", null);
                container.Insert(north, storage);
                container.Insert(new DataSubStation(-1, "South", "spare feeder", null), storage);
                container.Insert(new DataVoltageLevel(-1, "110 kV", north), north);
                container.Insert(new DataSubStation(-1, "West", null), storage);
                // The explorer makes a proxy for each element it shows.
                Facade.CreateProxy(storage);
                foreach (IElement element in storage.GetAllChildrenByType<IElement>())
                    Facade.CreateProxy(element);

                using (PanelSearch panel = new PanelSearch("FEEDER"))
                {
                    panel.Show();
                    ListView list = (ListView)panel.Controls.Find("listView", true).Single();
                    ToolStripTextBox text = (ToolStripTextBox)((ToolStrip)panel.Controls.Find("toolStrip", true).Single()).Items["mTSTBSearch"];

                    panel.StartSearch();
                    WaitFor(() => list.Items.Count == 2 && !text.ReadOnly);

                    Assert.Equal(new[] { "North Feeder", "South" }, list.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text).OrderBy(n => n));
                    Assert.All(list.Items.Cast<ListViewItem>(), i => Assert.Equal("Plant", i.SubItems[3].Text));
                }
            }
            finally
            {
                container.RemoveStorage(storage);
                Directory.Delete(folder, true);
            }
        }
    }
}
