using System.Reflection;

// The storage manager takes this file's product version as the application version it checks a
// system database's minimum application version against; it is the product's (Studio.exe's).
[assembly: AssemblyFileVersion("5.1.0.0")]
