/*
 * Backs the settings tab as a single, lazily created instance that owns the category panels,
 * tracks which one is shown and exposes a command that resets them all. The constructor subscribes
 * to download start and finish so that the reset button is disabled while a download runs. Panels
 * are kept in a fixed order in Settings, and its first entry, the notification panel, is shown by
 * default. Selecting a category raises a property change so the bound view switches, and the
 * language panel is reloaded from its stored culture each time it is selected.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Input;

using JaldeMex.SoftwareUpdate.ViewModels.Settings;
using App.Resources;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

/// <summary>
/// Holds the global logic for the "Settings" Tab in SoftwareUpdate
/// </summary>
public sealed class SettingsViewModel : SettingsBase
{
	/// <summary>
	/// Created on the first GetInstance call and kept from then on.
	/// </summary>
	private static SettingsViewModel instance;

	private IViewModelBase currentSettingsView;

	private bool _resetAllButtonIsEnabled;
	private ObservableCollection<IViewModelBase> _settingsViewCollection;
	private bool _isCategoryListboxEnabled = true;
	private LanguageSettingsViewModel _languageSettingsViewModel;
	private DefaultNotificationSettings _notificationSettings;
	private DiskCacheSettings _downloadBehaviourSettings;
	private DownloadSettingsView _downloadSettings;
	private ProxySettingsView _proxySettings;
	private Visibility _visibilityOfSettingsDisabledTextbox = Visibility.Collapsed;

	private SettingsViewModel()
	{
		// The started handler disables Reset All and the finished handler enables it again.
		DownloadManager.AddDownloadFinishedHandler(DownloadManager_DownloadManagerStoppedEvent);
		DownloadManager.AddDownloadStartedHandler(DlSettingsViewModel_DownloadManagerStartedEvent);

		_resetAllButtonIsEnabled = true;

		NotificationSettings = new DefaultNotificationSettings();
		DownloadBehaviour = new DiskCacheSettings();
		DownloadSettings = new DownloadSettingsView();
		ProxySettings = new ProxySettingsView();

		LanguageSettings = new LanguageSettingsViewModel();

		// When automatic download is enabled, the maximum download speed is set back to its
		// default before the panels are listed.
		if (DownloadBehaviour.GetAutomaticDownloadValue())
		{
			DownloadSettings.SetMaximalDownloadSpeedToDefault();
			Global.Log.Info("Keeping previous value of Download speed because Download when available value is now enabled");
		}

		Global.Log.Info("Validity of DownloadBehaviour setting: " + DownloadBehaviour.IsCheckedAutomaticDownload);

		// The order here is the order in which Reset All visits the panels, and index 0 is the
		// default view.
		Settings = new ObservableCollection<IViewModelBase>()
		{
			NotificationSettings,
			new ManagedProductsViewModel(),
			DownloadSettings,
			DownloadBehaviour,
			ProxySettings,
			new UpdateHistorySettingsView(),
			new LogSettingsView(),
			LanguageSettings,
			new AboutSettingsView(),
		};

		//Default is to show Notification settings on settings globalTab
		currentSettingsView = Settings[0];
	}

	public static SettingsViewModel GetInstance()
	{
		// Callers that must not create the instance use IsInstantiated instead.
		return instance ?? (instance = new SettingsViewModel());
	}
	public static bool IsInstantiated()
	{
		return instance != null;
	}

	#region Categories
	public DefaultNotificationSettings NotificationSettings
	{
		get { return _notificationSettings; }
		private set { _notificationSettings = value; }
	}

	public DiskCacheSettings DownloadBehaviour
	{
		get { return _downloadBehaviourSettings; }
		private set { _downloadBehaviourSettings = value; }
	}

	public DownloadSettingsView DownloadSettings
	{
		get { return _downloadSettings; }
		private set { _downloadSettings = value; }
	}

	public ProxySettingsView ProxySettings
	{
		get { return _proxySettings; }
		private set { _proxySettings = value; }
	}

	private LanguageSettingsViewModel LanguageSettings
	{
		get { return _languageSettingsViewModel; }
		set { _languageSettingsViewModel = value; }
	}
	#endregion

	#region ICommands
	public ICommand ResetAllSettings
	{
		get
		{
			// A new RelayCommand is built each time this property is read.
			return new RelayCommand(() =>
			{
				// Nothing is reset unless the user confirms. After confirmation, each panel is
				// reset in Settings order, the window is force-hidden and the application restarts
				// with no arguments.
				if (ConnectivityChecker.WaitUserConfirmation())
				{
					foreach (var panelContent in Settings)
					{
						panelContent.ResetSetting();
					}

					//Restore the global settings panel own state and visibility as well
					GetInstance().CategoryListboxEnable = true;
					MainWindow.GetSesuMainWindow().SetForceHide(true);
					RestartSesu.RestartSesuWithArguments(string.Empty);
				}
			});
		}
	}
	#endregion

	#region properties
	public ObservableCollection<IViewModelBase> Settings
	{
		get { return _settingsViewCollection; }
		set { _settingsViewCollection = value; }
	}

	public IViewModelBase CurrentSettingsView
	{
		get { return currentSettingsView; }
		set
		{
			currentSettingsView = value;

			//Refresh view because of binding mode used to Language Settings view only
			if (currentSettingsView == LanguageSettings)
			{
				LanguageSettings.SelectedCulture = LanguageSettings.CultureFromRegistry;
				LanguageSettings.RestartButtonEnabled = false;
			}

			OnPropertyChanged(Constants.kCurrentSettingsViewModel);
		}
	}

	public bool ResetAllSettingsEnabled
	{
		get
		{
			return _resetAllButtonIsEnabled;
		}
		set
		{
			_resetAllButtonIsEnabled = value;
			OnPropertyChanged(Constants.kResetAllSettingsEnabled);
		}
	}

	public void SelectAboutSettingsView()
	{
		// Picks the first panel of the requested type. If none matches, the current view stays as
		// it was. The three Select methods below work the same way.
		foreach (var viewContent in Settings)
		{
			if (viewContent is AboutSettingsView)
			{
				CurrentSettingsView = viewContent;
				return;
			}
		}
	}

	public void SelectDownloadSettingsView()
	{
		foreach (var viewContent in Settings)
			if (viewContent is DownloadSettingsView)
			{
				CurrentSettingsView = viewContent;
				return;
			}
	}

	public void SelectProxySettingsView()
	{
		foreach (var viewContent in Settings)
			if (viewContent is ProxySettingsView)
			{
				CurrentSettingsView = viewContent;
				return;
			}
	}

	public void SelectNotificationSettingsView()
	{
		foreach (var viewContent in Settings)
			if (viewContent is DefaultNotificationSettings)
			{
				CurrentSettingsView = viewContent;
				return;
			}
	}

	public bool CategoryListboxEnable
	{
		get { return _isCategoryListboxEnabled; }
		set
		{
			_isCategoryListboxEnabled = value;
			OnPropertyChanged(Constants.kIsCategoryListboxEnabled);
		}
	}

	/// <summary>
	/// Attached in the constructor to the download-started event.
	/// </summary>
	private void DlSettingsViewModel_DownloadManagerStartedEvent(object sender, EventArgs e)
	{
		ResetAllSettingsEnabled = false;
	}

	private void DownloadManager_DownloadManagerStoppedEvent(object sender, EventArgs e)
	{
		ResetAllSettingsEnabled = true;
	}
	#endregion

	public Visibility VisibilityOfSettingsDisabledTextbox
	{
		get
		{
			return _visibilityOfSettingsDisabledTextbox;
		}
		set
		{
			_visibilityOfSettingsDisabledTextbox = value;
			// The property name raised here comes from StringDecoder rather than from Constants.
			OnPropertyChanged(StringDecoder.GetEntry713());
		}
	}
}
