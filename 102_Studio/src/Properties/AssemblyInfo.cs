using System.Reflection;
using System.Runtime.InteropServices;

// Company, product and version name the per-user data folder
// (<AppData>\<Company>\<Product>\<Version>\): studio_op.xml, panel.config and the services' files.
[assembly: AssemblyTitle("FennoZa S1 Studio")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyCompany("Zallanex Electric")]
[assembly: AssemblyProduct("FennoZa S1 Studio")]
[assembly: AssemblyCopyright("Copyright © Zallanex Electric")]
[assembly: ComVisible(false)]
[assembly: AssemblyVersion("5.1.0.0")]
[assembly: AssemblyFileVersion("5.1.0.0")]
