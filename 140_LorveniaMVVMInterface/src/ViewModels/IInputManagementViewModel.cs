using System;
using System.Threading.Tasks;
using System.Windows.Input;
using Lorvenia.Data.Models;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IInputManagementViewModel : IDisposable
    {
        ProjectModel Current { get; set; }

        string CurrentPath { get; set; }

        Converter Converter { get; }

        SettingFile SettingFile { get; }

        SettingFile DefaultP5File { get; }

        string ConversionTemplate { get; set; }

        bool IsFileSigned { get; set; }

        bool IsModified { get; set; }

        bool IsNew { get; set; }

        bool IsOpen { get; set; }

        bool IsEditing { get; set; }

        bool FromExistingTemplate { get; set; }

        Action InputChanged { get; set; }

        ICommand CancelCommand { get; set; }

        ICommand CloseMappingCommand { get; set; }

        Task InitializeViewModel();
    }
}
