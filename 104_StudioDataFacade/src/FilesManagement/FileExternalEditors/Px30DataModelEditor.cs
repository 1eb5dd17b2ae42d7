using System.Collections.Generic;
using System.IO;
using System.Text;
using Melrovex.Globalization;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement.FileExternalEditors
{
    /// <summary>
    /// External editor for data model files; it passes output location, data model path and culture
    /// as command-line switches.
    /// </summary>
    public class Px30DataModelEditor : FileExternalEditor
    {
        public Px30DataModelEditor(string name, string path, string arguments, bool lockStudio)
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

            //Treat the specified path
            if (string.IsNullOrEmpty(path))
                return false;

            //Send custom output path and name
            argsList.Add(string.Format("/outpath=\"{0}\"", System.IO.Path.GetDirectoryName(path)));
            // Output folder and name are taken from the path before its extension is changed; for
            // example C:\Cfg\dev.set gives /outpath="C:\Cfg" and /outname="dev.set".
            argsList.Add(string.Format("/outname=\"{0}\"", System.IO.Path.GetFileName(path)));

            if (!string.IsNullOrEmpty(ext))
            {
                // Only the /DMod path gets the new extension; with ext "xml" the example above
                // sends /DMod="C:\Cfg\dev.xml".
                path = System.IO.Path.ChangeExtension(path, ext);
            }
            // Returns false instead of starting when the editor executable is missing.
            if (!System.IO.File.Exists(ExpandedPath))
                return false;

            //Send the Dmod path cotaning file name
            argsList.Add(string.Format("/DMod=\"{0}\"", path));
            
            return Start(ExpandedPath, argsList, WorkDirectory, SingleInstanceAllowed);
        }

        /// <summary>
        /// Start an extern process for a P740 editor.
        /// </summary>
        /// <param name="pathApp">The path to the executable to start.</param>
        /// <param name="cmdParamters">The parameters for the command line.</param>
        /// <param name="workDirectory">The default directory used by the process.</param>
        /// <param name="singleInstanceAllowed">Specify if the editor can have multiple instances</param>
        /// <returns></returns>
        public override bool Start(string pathApp, List<string> cmdParamters, string workDirectory, bool singleInstanceAllowed)
        {
            string lang;
            // zh-CN is replaced by en-GB, so a Chinese UI language starts the editor in British
            // English; any other language is passed unchanged.
            if (LanguageResources.Language.Equals("zh-CN"))
                lang = "en-GB";
            else
                lang = LanguageResources.Language;

            // The culture switch is appended last, after the switches added by OpenFile.
            cmdParamters.Add(string.Format("/culture=\"{0}\"", lang));
            return base.Start(pathApp, cmdParamters, workDirectory, singleInstanceAllowed);
        }

        public override bool Start(string pathApp, string pathFile, string options, string workDirectory, bool singleInstanceAllowed)
        {
            var sb = new StringBuilder(options);
            // A space is added only when options already hold text, so the result never starts
            // with a separator.
            if (!string.IsNullOrEmpty(options))           
                sb.Append(" ");

            // Unlike the list overload, this culture value is not quoted; for example options "/x"
            // give "/x /culture=en-GB".
            sb.Append("/culture=");
            if (LanguageResources.Language.Equals("zh-CN"))
                sb.Append("en-GB");
            else
                sb.Append(LanguageResources.Language);
            return base.Start(pathApp, pathFile, sb.ToString(), workDirectory, singleInstanceAllowed);
        }

    }
}
