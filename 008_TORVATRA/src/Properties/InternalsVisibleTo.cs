using System.Runtime.CompilerServices;

// The tests drive the wizard through its presenter.
[assembly: InternalsVisibleTo("Torvatra.Tests")]
