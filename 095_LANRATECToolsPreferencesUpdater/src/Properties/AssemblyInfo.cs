using System.Reflection;

[assembly: AssemblyTitle("LANRATEC Preferences Updater")]
[assembly: AssemblyDescription("Backs up, restores and deletes the Studio user preferences")]
[assembly: AssemblyCompany("Zallanex Electric")]
[assembly: AssemblyProduct("FennoZa S1 Studio")]
[assembly: AssemblyCopyright("Copyright © Zallanex Electric")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
