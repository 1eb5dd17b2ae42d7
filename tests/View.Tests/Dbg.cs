using System; using System.IO; using System.Linq; using Xunit; using Xunit.Abstractions;
namespace View.Tests
{
    public class Dbg
    {
        ITestOutputHelper o; public Dbg(ITestOutputHelper o) { this.o = o; }
        [Fact]
        public void D1() {
            TestEnvironment.Init();
            string output = Path.GetDirectoryName(typeof(Dbg).Assembly.Location);
            string p = Path.Combine(output, "Studio.View.Panel.Search.dll");
            System.Reflection.Assembly a = null;
            o.WriteLine("path " + p + " " + File.Exists(p) + " base " + AppDomain.CurrentDomain.BaseDirectory);
            a = a ?? System.Reflection.Assembly.LoadFrom(p);
            var t = a.GetTypes().First(x => x.Name == "PanelModule");
            var inst = a.CreateInstance(t.FullName);
            o.WriteLine("inst " + inst + " " + (inst is Studio.View.Library.Panel.IPanelViewModule));
            Assert.True(false);
        }
    }
}
