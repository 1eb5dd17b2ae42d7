using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.View.Panel.Startup;
using Xunit;

namespace SystemsModule.Tests
{
    public class StartPageTests
    {
        [Fact]
        public void StartPage_ListsTheRecentSystemsNewestFirst()
        {
            TestEnvironment.Init();
            string folder = Path.Combine(Path.GetTempPath(), "SystemsModuleTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            MRUSystems.Instance.Clear();
            try
            {
                PanelModule module = new PanelModule();
                using (DocumentStartup page = module.TypedPanel)
                {
                    page.Show();
                    Application.DoEvents();
                    FlowLayoutPanel list = (FlowLayoutPanel)page.Controls.Find("mRecentSystemsFlowLayoutPanel", true)[0];
                    Assert.DoesNotContain(list.Controls.Cast<Control>(), c => c is LinkLabel);

                    // the list follows the recent systems as they are opened
                    MRUSystems.Instance.Add(System.IO.Path.Combine(folder, "North.ssd"));
                    MRUSystems.Instance.Add(System.IO.Path.Combine(folder, "South.ssd"));
                    Application.DoEvents();

                    Assert.Equal(new[] { "South", "North" }, list.Controls.OfType<LinkLabel>().Select(l => l.Text).ToArray());
                }
            }
            finally
            {
                MRUSystems.Instance.Clear();
                System.IO.Directory.Delete(folder, true);
            }
        }
    }
}
