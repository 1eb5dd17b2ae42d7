using System.Reflection;

// The product's version (as Studio.exe's), which the storage manager reads from this assembly as the
// application's version when it opens a system and checks the system's minimum application version.
[assembly: AssemblyFileVersion("5.1.0.0")]
