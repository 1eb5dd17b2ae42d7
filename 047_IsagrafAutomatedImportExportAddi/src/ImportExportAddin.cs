using System;
using System.Collections.Generic;
using System.IO;
using ISaGRAF.Acf;
using ISaGRAF.Acf.Core.Shell;
using log4net;

namespace IsagrafAutomatedImportExportAddin
{
    /// <summary>
    /// Entry of the add-in: the workbench is started with "/out epro.import:&lt;b64 path&gt;
    /// epro.export:&lt;b64 path&gt; epro.project:&lt;name&gt;" (the parts may follow each other without
    /// spaces). The archive is imported into the project when it exists, then the project is
    /// exported to the export path.
    /// </summary>
    public static class ImportExportAddin
    {
        private const string ImportKey = "epro.import:";
        private const string ExportKey = "epro.export:";
        private const string ProjectKey = "epro.project:";

        public static bool Execute(string arguments, IAcfSolution solution, IAcfUIShell uiShell, Func<string, IAcfServiceProviderElement> findProject, ILog logger)
        {
            var values = Parse(arguments);
            values.TryGetValue(ProjectKey, out var projectName);
            var project = findProject(projectName?.Trim());
            if (project == null)
            {
                uiShell.ReportError("IsagrafAutomatedImportExportAddin: project not found: " + projectName, null, typeof(ImportExportAddin), string.Empty);
                return false;
            }

            if (values.TryGetValue(ImportKey, out var import))
            {
                var importPath = Utils.Base64Decode(import.Trim());
                if (File.Exists(importPath))
                {
                    ImportExportService.Import(project, uiShell, importPath);
                }
            }

            if (values.TryGetValue(ExportKey, out var export))
            {
                ImportExportService.Export(project, solution, uiShell, logger, Utils.Base64Decode(export.Trim()));
            }

            return true;
        }

        /// <summary>
        /// The value of each key, up to the next key (base64 has no '.', so a key cannot occur in
        /// a value).
        /// </summary>
        private static Dictionary<string, string> Parse(string arguments)
        {
            var keys = new[] { ImportKey, ExportKey, ProjectKey };
            var values = new Dictionary<string, string>();
            foreach (var key in keys)
            {
                int start = arguments.IndexOf(key, StringComparison.Ordinal);
                if (start < 0)
                {
                    continue;
                }

                start += key.Length;
                int end = arguments.Length;
                foreach (var other in keys)
                {
                    int next = arguments.IndexOf(other, start, StringComparison.Ordinal);
                    if (next >= 0 && next < end)
                    {
                        end = next;
                    }
                }

                values[key] = arguments.Substring(start, end - start);
            }

            return values;
        }
    }
}
