using System;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;
using Melrovex.AssemblyLoader;
using Melrovex.AssemblyLoader.Providers;
using Xunit;

namespace Foundation.Tests
{
    public class AssemblyLoaderTests
    {
        [Fact]
        public void AssemblyIsResolvedFromConfigCodeBase()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string name = "CodeBaseProbe" + Guid.NewGuid().ToString("N");
            string path = Path.Combine(dir, name + ".dll");
            // The assembly is built in a domain of its own, so this one knows it only by the config file.
            AppDomain builder = AppDomain.CreateDomain("builder", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory });
            builder.SetData("path", path);
            builder.DoCallBack(SaveAssembly);
            AppDomain.Unload(builder);
            string config = Path.Combine(dir, "app.config");
            File.WriteAllText(config, string.Format(
                "<configuration><runtime><assemblyBinding xmlns=\"urn:schemas-microsoft-com:asm.v1\"><dependentAssembly>" +
                "<assemblyIdentity name=\"{0}\" culture=\"neutral\" /><codeBase version=\"1.2.0.0\" href=\"{1}\" />" +
                "</dependentAssembly></assemblyBinding></runtime></configuration>", name, path));

            AssemblyLoader.AddPathProvider(new ConfigFilePathProvider(config));

            Assembly assembly = Assembly.Load(name + ", Version=1.2.0.0, Culture=neutral, PublicKeyToken=null");
            Assert.Equal(path, assembly.Location);
        }

        private static void SaveAssembly()
        {
            string path = (string)AppDomain.CurrentDomain.GetData("path");
            AssemblyName name = new AssemblyName(Path.GetFileNameWithoutExtension(path)) { Version = new Version(1, 2, 0, 0) };
            AssemblyBuilder assembly = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, Path.GetDirectoryName(path));
            assembly.DefineDynamicModule(name.Name, name.Name + ".dll");
            assembly.Save(name.Name + ".dll");
        }
    }
}
