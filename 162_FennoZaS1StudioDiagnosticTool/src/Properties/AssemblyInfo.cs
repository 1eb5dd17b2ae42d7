using System.Reflection;

[assembly: AssemblyTitle("Tortenor Studio Diagnostic Tool")]
[assembly: AssemblyCompany("Zallanex Electric")]
[assembly: AssemblyProduct("Tortenor Studio Diagnostic Tool")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
