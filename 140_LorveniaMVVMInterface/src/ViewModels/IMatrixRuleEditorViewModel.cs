using System;
using System.Collections.ObjectModel;
using Lorvenia.Data.DeviceModels;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.Data.Models;
using Lorvenia.SettingConverter.Rules;
using System.Collections.Generic;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IMatrixRuleEditorViewModel
    {
        MatrixRuleSubset Current { get; set; }

        ConversionTemplate Template { get; set; }

        SettingFile SettingFile { get; set; }

        SettingFile P5File { get; set; }

        ObservableCollection<GenericGroup> SourceGroups { get; set; }

        ObservableCollection<GenericGroup> P5Tabs { get; set; }

        SettingFileManager SettingFileManager { get; set; }

        /// <summary>
        /// Called with the editor's modified state whenever it changes.
        /// </summary>
        Action<bool> SetModifiedState { get; set; }

        /// <summary>
        /// Switches the filtering of the whole mapping page off.
        /// </summary>
        Action DisableFiltering { get; set; }

        List<string> MatrixInputs { get; set; }

        List<string> MatrixOutputs { get; set; }

        IEnumerable<MatrixConnectionType> ConnectionTypes { get; set; }

        void SetFilter(MatricesFilterModel filter);
    }
}
