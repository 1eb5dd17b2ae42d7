using System;
using System.Collections.ObjectModel;
using Lorvenia.Data.DeviceModels;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.Data.Models;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface ISettingsMappingViewModel
    {
        IConverter Converter { get; set; }

        ConversionTemplate Template { get; set; }

        bool IsModified { get; set; }

        Action<bool> ModificationChanged { get; set; }

        SettingFile SettingFile { get; set; }

        SettingFile P5File { get; set; }

        ObservableCollection<GenericGroup> SourceGroups { get; set; }

        ObservableCollection<GenericGroup> P5Tabs { get; set; }

        void SetFilter(SettingsFilterModel filter, bool ignoreLocal = false);

        object GetSettingRuleSets();
    }
}
