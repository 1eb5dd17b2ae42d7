using System.Runtime.CompilerServices;

// The system load and import workers are internal; the module's tests run them as its handlers do.
[assembly: InternalsVisibleTo("SystemsModule.Tests")]
