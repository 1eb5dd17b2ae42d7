using System.Runtime.CompilerServices;

// The settings exporters are internal; the facade tests drive them as ExportSettingsFileWorker does.
[assembly: InternalsVisibleTo("Studio.Data.Driver.FacadeTests")]
