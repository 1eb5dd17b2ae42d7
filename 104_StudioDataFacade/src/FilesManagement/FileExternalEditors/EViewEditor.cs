/*
 * External editor that opens a file by starting its own executable with the quoted file path and,
 * when stored Arguments are set, a /DMod option carrying them.
 */
using System.Collections.Generic;
using System.IO;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement.FileExternalEditors
{
    public class EViewEditor : FileExternalEditor
    {
        public EViewEditor(string name, string path, string arguments, bool lockStudio)
            : base(name, path, arguments, lockStudio)
        {
        }

        /// <summary>
        /// Open a file in this editor on the specified panel
        /// </summary>
        /// <param name="panel"></param>
        /// <param name="path"></param>
        /// <param name="arguments"></param>
        /// <param name="ext"></param>
        /// <returns></returns>
        public override bool OpenFile(DockPanel panel, string path, string arguments, string ext)
        {
            var argsList = new List<string>();
            // Nothing is started and false is returned when the path is empty or the editor's
            // executable at ExpandedPath does not exist.
            if (string.IsNullOrEmpty(path))
                return false;
            if (!string.IsNullOrEmpty(ext))
            {
                // Example: a\b.xyz with ext cfg becomes a\b.cfg.
                path = System.IO.Path.ChangeExtension(path, ext);
            }
            if (!System.IO.File.Exists(ExpandedPath))
                return false;

            argsList.Add(string.Format("\"{0}\"", path));

            if (!string.IsNullOrEmpty(Arguments))
                argsList.Add(string.Format("/DMod=\"{0}\"", Arguments));

            // Stored Arguments are cleared before starting, so they go with this launch only.
            Arguments = string.Empty;

            return Start(ExpandedPath, argsList, WorkDirectory, SingleInstanceAllowed);
        }
    }
}
