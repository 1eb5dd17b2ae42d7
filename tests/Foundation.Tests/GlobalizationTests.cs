using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using Microsoft.CSharp;
using Xunit;

namespace Foundation.Tests
{
    public class GlobalizationTests
    {
        private const string HOST =
            "using Melrovex.Globalization;" +
            "class Host { static void Main() {" +
            "  Studio.Globalization.Language.Setup();" +
            "  System.Console.Write(string.Join(\"|\", LanguageResources.Language, LanguageResources.AvailableLanguages[\"en-GB\"]," +
            "    LanguageResources.GetString(\"Studio\", \"culture\"), LanguageResources.GetString(\"NoSuchKey\")));" +
            "} }";

        [Fact]
        public void SetupRegistersStudioSetAndKeysAreReadFromLanguageFile()
        {
            // Setup reads the language files beside the program's exe, and the test host's exe is
            // elsewhere: a small program, given the shipped language folder, starts it instead.
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            string languageDir = Path.Combine(dir, "Globalization", "Studio", "en-GB");
            Directory.CreateDirectory(languageDir);
            File.Copy(Path.Combine(bin, "Globalization", "Studio", "en-GB", "Studio.ui"), Path.Combine(languageDir, "Studio.ui"));
            CompilerParameters parameters = new CompilerParameters(
                new[] { Path.Combine(bin, "Studio.Globalization.dll"), Path.Combine(bin, "Melrovex.Globalization.dll") },
                Path.Combine(dir, "Host.exe")) { GenerateExecutable = true };
            Assert.Empty(new CSharpCodeProvider().CompileAssemblyFromSource(parameters, HOST).Errors);

            ProcessStartInfo info = new ProcessStartInfo(parameters.OutputAssembly) { UseShellExecute = false, RedirectStandardOutput = true };
            info.EnvironmentVariables["MONO_PATH"] = bin;
            using (Process host = Process.Start(info))
            {
                // A key the file lacks is shown as itself.
                Assert.Equal("en-GB|English|en-GB|NoSuchKey", host.StandardOutput.ReadToEnd());
            }
            Directory.Delete(dir, true);
        }
    }
}
