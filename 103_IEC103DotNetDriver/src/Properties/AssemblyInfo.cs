using System.Runtime.CompilerServices;

// The tests of the file code reach its internal readers and writers.
[assembly: InternalsVisibleTo("StudioData.Tests")]

// The IEC 103 driver reads device dates through the bridge's own date reader.
[assembly: InternalsVisibleTo("Studio.Data.Driver.Iec103")]
