/*
 * Holds the settings gathered from the command line: the configuration file name, data model
 * folder, log folder and data model language. The copy constructor copies all four properties into
 * a new instance.
 */
namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdConfig
    {
        public CmdConfig()
        {
        }

        public CmdConfig(CmdConfig cfg)
        {
            ConfigFileName = cfg.ConfigFileName;
            DataModelsFolderPath = cfg.DataModelsFolderPath;
            LogFolderPath = cfg.LogFolderPath;
            PreferredDataModelLanguage = cfg.PreferredDataModelLanguage;
        }

        public string ConfigFileName { get; set; }
        public string DataModelsFolderPath { get; set; }
        public string LogFolderPath { get; set; }
        public string PreferredDataModelLanguage { get; set; }
    }
}
