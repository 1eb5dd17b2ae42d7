/*
 * Opens a project file as a view model, choosing between a mapping project, a zip archive
 * extracted to a temporary folder, and a conversion project, an XML file loaded directly. Resolve
 * first runs the existence and extension checks, then picks the kind by file extension, rebuilds
 * the _validators list for that kind, runs it in order and only then opens the file. Both open
 * paths load a ProjectModel through the XML service and make its stored paths absolute relative to
 * the opened file. Each then hands the model to a view model resolved from the Unity container
 * before initializing it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Validators;
using Lorvenia.MVVM.Validators.Base;
using Unity;

namespace Lorvenia.MVVM.Services
{
    public class ProjectResolverService : IProjectResolverService
    {
        private readonly IXmlService _xmlService;
        private readonly IZipService _zipService;
        private readonly IUnityContainer _container;
        private readonly ISettingsService _settingsService;
        private readonly IResourceService _resourceService;
        private readonly IFileExtensions _fileExtensions;
        private readonly IProjectPathsService _projectPathsService;

        /// <summary>
        /// This list is rebuilt on each Resolve call for the chosen project kind and read by
        /// Validate, so a Build...Validators method must run before Validate.
        /// </summary>
        private IList<ValidatorBase> _validators;

        private readonly string _projectZipFileName;
        private readonly string _ctZipFileName;
        private readonly string _extractedExtension;
        public ProjectResolverService(
            IXmlService xmlService,
            IZipService zipService,
            IUnityContainer container,
            ISettingsService settingsService,
            IResourceService resourceService,
            IFileExtensions fileExtensions, 
            IProjectPathsService projectPathsService)
        {
            _xmlService = xmlService;
            _zipService = zipService;
            _container = container;
            _settingsService = settingsService;
            _resourceService = resourceService;
            _fileExtensions = fileExtensions;
            _projectPathsService = projectPathsService;
            // The "as string" casts leave these names null when a setting value is not a string.
            _projectZipFileName = _settingsService.Get("ProjectZipName") as string;
            _ctZipFileName = _settingsService.Get("CTZipName") as string;
            _extractedExtension = _settingsService.Get("ExtractedDirectoryExtension") as string;
        }
        
        public ISelectableViewModel Resolve(string pathToOpen)
        {
            ValidateInput(pathToOpen);
            // Any path not ending in a mapping extension takes the conversion branch.
            if (IsMappingProject(pathToOpen))
            {
                BuildMappingProjectValidators(pathToOpen);
                // Resolve reads no result from the validators and goes on to open the file once
                // Validate returns.
                Validate();
                return OpenMappingProject(pathToOpen);
            }
            else
            {
                BuildConversionProjectValidators(pathToOpen);
                Validate();
                return OpenConversionProject(pathToOpen);
            }
        }

        private void ValidateInput(string pathToOpen)
        {
            // validate file
            new ProjectFileExistsValidator(pathToOpen, _resourceService).Validate();
            new ProjectExtensionValidator(pathToOpen, _resourceService, _fileExtensions).Validate();
        }

        private void BuildConversionProjectValidators(string pathToOpen)
        {
            _validators = new List<ValidatorBase>()
            {
                // validate content
                new ConversionProjectContentValidator(pathToOpen, _xmlService, _resourceService)
            };
        }

        private void BuildMappingProjectValidators(string pathToOpen)
        {
            // The admin check comes first in the list, so it runs before any archive content is
            // examined.
            _validators = new List<ValidatorBase>()
            {
                new AdminValidator(_resourceService),
                new ValidZipValidator(pathToOpen, _resourceService),
                new MappingProjectContentValidator(pathToOpen, _resourceService, _settingsService),
                new MappingProjectXmlContentValidator(pathToOpen, _xmlService, _resourceService, _settingsService)
            };
        }

        private void Validate()
        {
            foreach (ValidatorBase v in _validators)
            {
                v.Validate();
            }
        }

        private ISelectableViewModel OpenMappingProject(string pathToOpen)
        {
            // The extracted-directory setting is joined to the local application data folder, and
            // the result is then used as a composite format string. Any {0} placeholder in it
            // receives a yyyy-MM-dd.HH-mm-ss timestamp, a dot and a 32-digit hex GUID, so each
            // open gets its own folder even within one second.
            string tempDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _extractedExtension);
            tempDirectory = string.Format(tempDirectory, DateTime.Now.ToString("yyyy-MM-dd.HH-mm-ss") + "." + Guid.NewGuid().ToString("N"));
            _zipService.Extract(pathToOpen, tempDirectory);
            string projectFilePath = Path.Combine(tempDirectory, _projectZipFileName);
            string ctFilePath = Path.Combine(tempDirectory, _ctZipFileName);
            // A custom template file present in the extracted archive marks the project as custom.
            bool logicalExists = File.Exists(ctFilePath);
           
            // The project file is read from the extracted folder, but its paths are made absolute
            // against the archive's own folder, not the temporary one.
            ProjectModel projectModel = _xmlService.Load<ProjectModel>(projectFilePath);
            // Because we will support old versions file paths, we initially load them and convert relative ones to absolute.
            projectModel = _projectPathsService.ToAbsolutePaths(pathToOpen, projectModel);

            if (logicalExists)
            {
                // For a custom project, TemplateFilePath holds a localized label from the resource
                // service, while the real file is CustomTemplateFilePath inside the temporary
                // folder.
                projectModel.IsCustom = logicalExists;
                projectModel.CustomTemplateFilePath = ctFilePath;
                projectModel.TemplateFilePath = _resourceService.Get("CustomLabel");
            }

            IGeneralMappingViewModel viewModel = _container.Resolve<IGeneralMappingViewModel>();
            IInputManagementViewModel inputManagementViewModel = _container.Resolve<IInputManagementViewModel>();
            inputManagementViewModel.Current = projectModel;
            inputManagementViewModel.CurrentPath = pathToOpen;
            inputManagementViewModel.IsOpen = true;
            // A custom template always counts as starting from an existing template; otherwise the
            // project's saved Existing flag decides.
            if (logicalExists)
            {
                inputManagementViewModel.FromExistingTemplate = true;
            }
            else
            {
                inputManagementViewModel.FromExistingTemplate = projectModel.Existing;
            }

            // The temporary folder path is kept on the view model, the only place this method
            // records it.
            viewModel.TemporaryDirectory = tempDirectory;
            viewModel.ProjectName = projectModel.ProjectName;
            viewModel.CurrentPath = pathToOpen;
            viewModel.IsSelected = true;
            viewModel.InputManagementViewModel = inputManagementViewModel;
            // InitializeViewModel is called only after Current, CurrentPath, IsOpen and
            // FromExistingTemplate are set, so it sees the loaded project.
            viewModel.InputManagementViewModel.InitializeViewModel();

            return viewModel;
        }

        public bool IsMappingProject(string pathToOpen)
        {
            List<string> mappingWorkspaceExtensions = new List<string>();
            // The filter is split on '|' and its second piece is used with every '*' removed; for
            // example, "Workspace|*.abc" gives ".abc". A filter without '|' throws here.
            string newEx = _fileExtensions.MappingWorkspaceExtensionsFilter.Split(new[] { '|' })[1];
            newEx = newEx.Replace('*'.ToString(), string.Empty);
            mappingWorkspaceExtensions.Add(newEx);
            // The obsolete filter is optional and is read only when it is not blank.
            if (!string.IsNullOrWhiteSpace(_fileExtensions.ObsoleteMappingWorkspaceExtensionsFilter))
            {
                string obsoleteEx = _fileExtensions.ObsoleteMappingWorkspaceExtensionsFilter.Split(new[] { '|' })[1];
                obsoleteEx = obsoleteEx.Replace('*'.ToString(), string.Empty);
                mappingWorkspaceExtensions.Add(obsoleteEx);
            }
            // EndsWith(string) compares case-sensitively with the current culture, so "P.ABC" does
            // not match ".abc".
            return mappingWorkspaceExtensions.Any(pathToOpen.EndsWith);
        }

        public ISelectableViewModel OpenConversionProject(string filePath)
        {
            // Unlike a mapping project, the conversion file is loaded in place, with no extraction
            // and no temporary folder.
            ProjectModel deviceModel = _xmlService.Load<ProjectModel>(filePath);
            IProjectViewModel<ProjectModel> selectableViewModel =
                _container.Resolve<IProjectViewModel<ProjectModel>>();
            // Because we will support old versions file paths, we initially load them and convert relative ones to absolute.
            deviceModel = _projectPathsService.ToAbsolutePaths(filePath, deviceModel);
            // Current and CurrentPath are set before InitializeViewModel runs.
            selectableViewModel.Current = deviceModel;
            selectableViewModel.CurrentPath = filePath;
            selectableViewModel.InitializeViewModel();
            return selectableViewModel;
        }
    }
}
