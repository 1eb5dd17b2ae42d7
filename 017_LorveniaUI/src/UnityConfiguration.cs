/*
 * Builds the application's Unity container in three steps whose order matters. Interface mappings
 * come first. Next comes a logging service factory that needs the logs view model registered in
 * the first step. Last, types are loaded by reflection from a separate assembly, and that step
 * resolves the logging service to report failures. Plain RegisterType mappings give a new instance
 * on each resolve, while the logs view model and the settings, resources, messenger and store
 * services are singletons shared by everything resolved from the container.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using AutoMapper;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.FilesData;
using Lorvenia.MVVM.Generic;
using Lorvenia.MVVM.Interface;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.Services;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.ViewModels;
using Lorvenia.UI.Interfaces;
using Lorvenia.UI.Logger;
using Lorvenia.UI.Profiles;
using Lorvenia.UI.Service;
using Lorvenia.UI.UserControls;
using Lorvenia.UI.Windows;
using Unity;
using Unity.Lifetime;

// ReSharper disable RedundantTypeArgumentsOfMethod

namespace Lorvenia.UI
{
    public static class UnityConfiguration
    {
        /// <summary>
        /// This is a file name only; LoadDynamic looks for it in the running executable's
        /// directory.
        /// </summary>
        private const string AssemblyFileName = "Lorvenia.SettingConverter.dll";

        public static IUnityContainer Configure()
        {
            var container = new UnityContainer();

            // ConfigureDynamicLibraries resolves ILoggingService, and that factory in turn
            // resolves ILogsViewModel, so both earlier steps must run before it.
            ConfigureInterfaces(container);
            ConfigureLogger(container);
            ConfigureDynamicLibraries(container);
            return container;
        }

        private static void ConfigureInterfaces(IUnityContainer container)
        {
            // Each run of this factory builds a fresh AutoMapper configuration from MapperProfile
            // and returns a mapper created from it.
            container.RegisterFactory<IMapper>((ctr, type, name) =>
                        new MapperConfiguration(cfg => { cfg.AddProfile<MapperProfile>(); }).CreateMapper(),
                    (IFactoryLifetimeManager)null);
            // The filters are read from the application settings each time the factory runs, not
            // once when Configure runs.
            container.RegisterFactory<IFileExtensions>((ctr, type, name) => new FileExtensions
            {
                DictionaryExtensionsFilter     = Properties.Settings.Default.DictionaryExtensionsFilter,
                InputExtensionsFilter          = Properties.Settings.Default.InputExtensionsFilter,
                OutputFileExtensions           = Properties.Settings.Default.OutputFileExtensions,
                P5ExtensionsFilter             = Properties.Settings.Default.P5ExtensionsFilter,
                MappingWorkspaceExtensionsFilter = Properties.Settings.Default.MappingWorkspaceExtensionsFilter,
                ConversionWorkspaceExtensionsFilter = Properties.Settings.Default.ConversionWorkspaceExtensionsFilter,
                ObsoleteMappingWorkspaceExtensionsFilter = Properties.Settings.Default.ObsoleteMappingWorkspaceExtensionsFilter,
                ObsoleteConversionWorkspaceExtensionsFilter = Properties.Settings.Default.ObsoleteConversionWorkspaceExtensionsFilter,
            }, (IFactoryLifetimeManager)null);
            container.RegisterType<IWindowService, MVVM.Services.WindowsService>();

            // The flag is read once here, so the project view model type is fixed for the
            // container's lifetime: admin sessions get ProjectViewModel and others get
            // BasicProjectViewModel.
            if (StartupParameter.IsAdmin)
                container.RegisterType<IProjectViewModel<ProjectModel>, ProjectViewModel>();
            else
                container.RegisterType<IProjectViewModel<ProjectModel>, BasicProjectViewModel>();

            container.RegisterType<ISafetyWarningView, SafetyWarningWindow>();
            container.RegisterType<IConversionProgressViewModel, ConversionProgressViewModel>();
            container.RegisterType<IAboutViewModel, AboutViewModel>();
            container.RegisterType<IProgressView, ProgressWindow>();
            container.RegisterType<IAboutView, AboutWindow>();
            container.RegisterType<IMainViewModel, MainViewModel>();

            container.RegisterType<IStartPageViewModel, StartPageViewModel>();
            container.RegisterType<ISettingsMappingViewModel, SettingsMappingViewModel>();
            container.RegisterType<IConversionDetailsModelView, ConversionDetailsModelView>();
            container.RegisterType<IWatcherService, WatcherService>();
         
            container.RegisterType<ISettingRuleEditorViewModel, RuleEditorViewModel>();
            container.RegisterType<IMatrixRuleEditorViewModel, MatrixRuleEditorViewModel>();
            
            container.RegisterType<IInputManagementViewModel, InputManagementViewModel>();
            container.RegisterType<IExporterProgressViewModel, ExporterProgressViewModel>();
            container.RegisterType<IValidationProgressViewModel, ValidationProgressViewModel>();

            // A singleton, so every logging service built by ConfigureLogger and every view model
            // that takes ILogsViewModel share the same instance.
            container.RegisterSingleton<ILogsViewModel, LogsViewModel>();

            container.RegisterSingleton<ISettingsService, SettingsService>();
            container.RegisterSingleton<IResourceService, ResourcesService>();
            container.RegisterSingleton<IMessengerService, MessengerService>();

            // A concrete type registered without an interface, with one instance per container.
            container.RegisterSingleton<IOStoreService>();

            container.RegisterType<IProjectResolverService, ProjectResolverService>();

            container.RegisterType<IEditorViewModel, EditorViewModel>();

            container.RegisterType<ProjectModel>();

            container.RegisterType<ProjectControl>();
            container.RegisterType<StartPageControl>();

            container.RegisterType<IMainWindow, MainWindow>();
            container.RegisterType<ISettingsView, SettingsWindow>();
            container.RegisterType<IConversionDetailsView, ConversionDetailsWindow>();
            container.RegisterType<IEditorView, FormulaEditor>();

            container.RegisterType<MappingControl>();

            container.RegisterType<IXmlService, XmlService>();
            container.RegisterType<IContentReaderService, TemplateContentReaderService>();
            container.RegisterType<IVerificationService, VerificationService>();
            container.RegisterType<IZipService, ZipService>();
            container.RegisterType<IVerificationService, VerificationService>();

            container.RegisterType<ISystemService, SystemService>();
            container.RegisterType<IProjectPathsService, ProjectPathsService>();

            container.RegisterType<IMessageBoxView, MessageBoxWindow>();
            container.RegisterType<IMessageBoxViewModel, MessageBoxViewModel>();

            container.RegisterType<IMessageBoxService, MessageBoxService>();
            container.RegisterType<IMessageBoxOptions, MVVM.Generic.MessageBoxOptions>();

            container.RegisterType<ISignViewModel, SignViewModel>();
            container.RegisterType<ISettingsViewModel, SettingsViewModel>();

            container.RegisterType<IGeneralMappingViewModel, GeneralMappingViewModel>();
            container.RegisterType<IMatrixMappingViewModel, MatrixMappingViewModel>();
            container.RegisterType<IMatrixPickerViewModel, MatrixPickerViewModel>();
            container.RegisterType<IMatrixPickerView, MatrixPickerWindow>();
            container.RegisterType<IMatrixConnectionView, MatrixConnectionWindow>();

            container.RegisterType<IMatrixConnectionViewModel, MatrixConnectionViewModel>();

            container.RegisterType<IVariablesMappingViewModel, VariablesMappingViewModel>();
        }

        private static void ConfigureDynamicLibraries(IUnityContainer container)
        {
            // Resolved before the try block so the catch can log; resolving it would throw if
            // ConfigureLogger had not run first.
            var loggingService = container.Resolve<ILoggingService>();
            try
            {
                foreach (var type in LoadDynamic(AssemblyFileName))
                {
                    // Registered after everything else, so a loaded type mapped to an interface
                    // already registered above replaces that earlier default mapping.
                    container.RegisterType(type.Key, type.Value);
                }

            }
            catch (Exception ex)
            {
                // The exception is logged as fatal and rethrown, so a missing or unloadable
                // assembly makes Configure fail with the original exception.
                loggingService.Fatal(ex);
                throw;
            }
        }

        private static void ConfigureLogger(IUnityContainer container)
        {
            // The factory resolves the logs view model from the captured container and passes it
            // to LoggingService.GetLoggingService; because that view model is a singleton, every
            // logging service receives the same one.
            container.RegisterFactory<ILoggingService>((ctr, type, name) => LoggingService.GetLoggingService(container.Resolve<ILogsViewModel>()), (IFactoryLifetimeManager)null);
        }

        private static IDictionary<Type, Type> LoadDynamic(string assemblyName)
        {
            // Loaded from the executable's own directory rather than the current working
            // directory; LoadFrom throws if the file is not there.
            var assembly = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), assemblyName));

            var resultDictionary = new Dictionary<Type, Type>();
            foreach (var type in assembly.GetTypes())
            {
                // Only public, concrete types can become mapping targets; interfaces count as
                // abstract, so they are skipped as well.
                if (type.IsPublic && !type.IsAbstract)
                {
                    // GetInterfaces also returns inherited and framework interfaces such as
                    // IDisposable, so those get mapped to the type as well.
                    foreach (var @interface in type.GetInterfaces())
                    {
                        // The first type wins: if types A and B both implement IFoo and GetTypes
                        // returns A first, IFoo maps to A and B is ignored for that interface.
                        if (!resultDictionary.ContainsKey(@interface))
                        {
                            resultDictionary.Add(@interface, type);
                        }
                    }
                }
            }

            return resultDictionary;
        }
    }
}
