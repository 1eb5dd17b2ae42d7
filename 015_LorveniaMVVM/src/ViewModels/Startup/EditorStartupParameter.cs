using System.Collections.Generic;
using System.Collections.ObjectModel;
using Lorvenia.Data.DeviceModels;
using Lorvenia.MVVM.Consts;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.MVVM.ViewModels.Startup
{
    /// <summary>
    /// What the formula editor opens with: the kind of expression, its text, and the settings and
    /// variables it may refer to.
    /// </summary>
    public class EditorStartupParameter
    {
        public EditorType EditorType { get; set; }

        public string Text { get; set; }

        public string ConditionSetting { get; set; }

        public ObservableCollection<GenericGroup> SourceGroups { get; set; }

        public ObservableCollection<GenericGroup> P5Groups { get; set; }

        public SettingFile SettingFile { get; set; }

        public SettingFile P5File { get; set; }

        public SettingFileManager SettingFileManager { get; set; }

        public List<GenericGroup> VariablesGroup { get; set; }
    }
}
