using System;
using System.Collections.ObjectModel;
using Lorvenia.Data.DeviceModels;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IVariablesMappingViewModel
    {
        IConverter Converter { get; set; }

        ConversionTemplate Template { get; set; }

        bool IsModified { get; set; }

        Action<bool> ModificationChanged { get; set; }
    }
}
