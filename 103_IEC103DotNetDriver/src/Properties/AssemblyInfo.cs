using System.Runtime.CompilerServices;

// The tests of the file code reach its internal readers and writers.
[assembly: InternalsVisibleTo("StudioData.Tests")]
