using System;
using System.Collections.ObjectModel;
using Lorvenia.Data.DeviceModels;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.SettingFiles;
using System.Collections.Generic;
using Lorvenia.Data.Models;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IMatrixMappingViewModel
    {
        IConverter Converter { get; set; }

        ConversionTemplate Template { get; set; }

        bool IsModified { get; set; }

        Action<bool> ModificationChanged { get; set; }

        SettingFile SettingFile { get; set; }

        SettingFile P5File { get; set; }

        ObservableCollection<GenericGroup> SourceGroups { get; set; }

        ObservableCollection<GenericGroup> P5Tabs { get; set; }

        IList<Matrix> SourceMatrices { get; set; }

        IList<Matrix> P5Matrices { get; set; }

        void SetFilter(MatricesFilterModel filter, bool ignoreLocal = false);

        object GetMatrixRuleSets();
    }
}
