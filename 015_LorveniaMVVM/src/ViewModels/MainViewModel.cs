using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Messages;
using Lorvenia.SettingConverter.Interface.Errors;
using Microsoft.Win32;
using Unity;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// The main window: the open projects as tabs (new, open, save, save as, close), the start
    /// page and the log.
    /// </summary>
    public class MainViewModel : WindowBehaviour, IMainViewModel
    {
        private readonly IUnityContainer _container;
        private readonly IProjectResolverService _projectResolverService;
        private readonly IMessengerService _messengerService;
        private readonly IFileExtensions _fileExtensions;
        private ISelectableViewModel _selectedProject;

        public MainViewModel(IUnityContainer container, IProjectResolverService projectResolverService, IMessengerService messengerService,
            IFileExtensions fileExtensions, IStartPageViewModel startPage, ILogsViewModel logs)
        {
            _container = container;
            _projectResolverService = projectResolverService;
            _messengerService = messengerService;
            _fileExtensions = fileExtensions;
            StartPage = startPage;
            Logs = logs;

            NewProjectCommand = new DelegateCommand(NewProject);
            OpenProjectCommand = new DelegateCommand<string>(OpenProject);
            SaveProjectCommand = new DelegateCommand(() => _messengerService.Send(new SaveActiveProjectMessage()));
            SaveAsProjectCommand = new DelegateCommand(() => _messengerService.Send(new SaveAsActiveProjectMessage()));
            CloseProjectCommand = new DelegateCommand(CloseProject);
        }

        public IStartPageViewModel StartPage { get; }

        public ILogsViewModel Logs { get; }

        public ObservableCollection<ISelectableViewModel> Projects { get; } = new ObservableCollection<ISelectableViewModel>();

        public ISelectableViewModel SelectedProject
        {
            get => _selectedProject;
            set
            {
                if (_selectedProject != null)
                {
                    _selectedProject.IsSelected = false;
                }
                _selectedProject = value;
                if (_selectedProject != null)
                {
                    _selectedProject.IsSelected = true;
                }
                OnPropertyChanged(nameof(SelectedProject));
            }
        }

        public ICommand NewProjectCommand { get; }

        public ICommand OpenProjectCommand { get; }

        public ICommand SaveProjectCommand { get; }

        public ICommand SaveAsProjectCommand { get; }

        public ICommand CloseProjectCommand { get; }

        private void NewProject()
        {
            var project = _container.Resolve<IProjectViewModel<ProjectModel>>();
            Projects.Add(project);
            SelectedProject = project;
        }

        /// <summary>
        /// Opens the project at the path given, else the one picked in an open dialog; a project
        /// that fails its checks is reported in the log.
        /// </summary>
        private void OpenProject(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                var dialog = new OpenFileDialog { Filter = _fileExtensions.ConversionWorkspaceExtensionsFilter + "|" + _fileExtensions.MappingWorkspaceExtensionsFilter };
                if (dialog.ShowDialog() != true)
                {
                    return;
                }
                path = dialog.FileName;
            }
            try
            {
                ISelectableViewModel project = _projectResolverService.Resolve(path);
                Projects.Add(project);
                SelectedProject = project;
            }
            catch (Exception ex)
            {
                Logs.AddLog(ErrorLevel.Error, ex.Message);
            }
        }

        private void CloseProject()
        {
            if (SelectedProject == null)
            {
                return;
            }
            ISelectableViewModel project = SelectedProject;
            _messengerService.Send(new CloseActiveProjectMessage(project));
            Projects.Remove(project);
            (project as IDisposable)?.Dispose();
            SelectedProject = Projects.Count > 0 ? Projects[Projects.Count - 1] : null;
        }
    }
}
