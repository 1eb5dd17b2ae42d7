using System.Reflection;

// The driver's version is the version of the indexes it writes and accepts: a user index must carry it when the
// index version is checked, and the uninstall writes "5.1.0.0" into the index of the installed models.
[assembly: AssemblyVersion("5.1.0.0")]
