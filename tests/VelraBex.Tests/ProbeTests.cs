using System.Reflection;
using Xunit;
using Xunit.Abstractions;

namespace VelraBex.Tests
{
    public class ProbeTests
    {
        private readonly ITestOutputHelper output;
        public ProbeTests(ITestOutputHelper output) { this.output = output; }

        [Fact]
        public void Probe()
        {
            output.WriteLine("Entry: " + (Assembly.GetEntryAssembly()?.FullName ?? "null"));
        }
    }
}
