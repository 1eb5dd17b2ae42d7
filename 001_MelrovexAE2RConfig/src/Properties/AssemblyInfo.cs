using System.Reflection;
using System.Runtime.InteropServices;

[assembly: AssemblyTitle("AE2R Configuration")]
[assembly: AssemblyDescription("Configuration editor of AE2R, the automatic extraction of events and records for Courier devices")]
[assembly: AssemblyCompany("Zallanex Electric")]
[assembly: AssemblyProduct("AE2R Automatic Extract Events Records for Courier")]
[assembly: AssemblyCopyright("Copyright © Zallanex Electric")]
[assembly: ComVisible(false)]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
