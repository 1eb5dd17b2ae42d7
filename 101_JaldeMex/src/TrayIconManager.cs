/*
 * Drives the single system tray icon. It picks the icon's image, tooltip and context menu from the
 * update state, shows the icon while a download runs, and records in the registry whether an icon
 * is shown so ApplyTrayIconSetting can restore it later. The static constructor builds the two
 * menus and loads the four images once. Clicks on the icon or on a bold menu entry reach one
 * handler, which checks again for updates or, after a no-internet result, shows the main window.
 * Clicks and About do nothing until SetMainWindow has supplied a window.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

using JaldeMex.SoftwareUpdate.ViewModels.Settings;
using App.Resources;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.SystrayManagement;

public static class TrayIconManager
{
	private static ISesuMainWindow _sesuMainWindow;

    private static readonly NotifyIcon notifyIcon;
    private static readonly BitmapFrame updatesRecommendedIcon;
    private static readonly BitmapFrame criticalUpdatesRecommendedIcon;
    private static readonly BitmapFrame noUpdatesRecommendedIcon;
    private static readonly BitmapFrame sesuIcon;
    private static readonly ContextMenu sesuStandardMenu;
    private static readonly ContextMenu upToDateMenu;
    private static readonly ContextMenu noInternetMenu;

    static TrayIconManager()
    {
        // Starts hidden. Only DownloadManagerStarted and UpdateTrayIconState make it visible.
        notifyIcon = new NotifyIcon { IconVisibility = NotifyIconVisibility.Hidden };
        notifyIcon.MouseLeftButtonUp += OnNotifyIconClicked;

        sesuStandardMenu = new ContextMenu();
        MenuItem lmi = new MenuItem { Header = LocalizedText.NotifySystrayAbout };
        lmi.Click += LaunchAboutPopup;
        sesuStandardMenu.Items.Add(lmi);
        lmi = new MenuItem { Header = LocalizedText.NotifySystrayOpenSesu, FontWeight = FontWeights.Bold };
        lmi.Click += OnNotifyIconClicked;
        sesuStandardMenu.Items.Add(lmi);

        // This is the same instance as sesuStandardMenu, not a copy, so an edit to one menu shows
        // in both.
        upToDateMenu = sesuStandardMenu;

        noInternetMenu = new ContextMenu();
        lmi = new MenuItem { Header = LocalizedText.NotifySystrayAbout };
        lmi.Click += LaunchAboutPopup;
        noInternetMenu.Items.Add(lmi);
        lmi = new MenuItem { Header = LocalizedText.NotifySystrayShowNotificationsSettings, FontWeight = FontWeights.Bold };
        lmi.Click += NotifyIconClickOnNotificationSettings;
        noInternetMenu.Items.Add(lmi);

        // If an image fails to load, the exception is logged, and that image and any images after
        // it stay null.
        try
        {
            updatesRecommendedIcon = BitmapFrame.Create(new Uri(Constants.kUpdateAvailableIcon, UriKind.RelativeOrAbsolute));
            criticalUpdatesRecommendedIcon = BitmapFrame.Create(new Uri(Constants.kCriticalUpdateAvailableIcon, UriKind.RelativeOrAbsolute));
            noUpdatesRecommendedIcon = BitmapFrame.Create(new Uri(Constants.kNoUpdateAvailableIcon, UriKind.RelativeOrAbsolute));
            sesuIcon = BitmapFrame.Create(new Uri(Constants.kAppIcon, UriKind.RelativeOrAbsolute));
        }
        catch (IOException e)
        {
            Global.Log.Error("IOException when loading icons for the systray.", e);
        }
        catch (Exception e)
        {
            Global.Log.Error("Unexpected exception when loading icons for the systray.", e);
        }
    }

    public static ISesuMainWindow GetMainWindow()
	{
		return _sesuMainWindow;
	}

	public static void SetMainWindow(ISesuMainWindow sesuMainWindow)
	{
		_sesuMainWindow = sesuMainWindow;
	}

    internal static void SubscribeDownloadEvents()
    {
        // Without a running WPF application, no download handlers are attached and the icon does
        // not react to downloads.
        if (Application.Current != null)
        {
            DownloadManager.AddDownloadStartedHandler(DownloadManagerStarted);
            DownloadManager.AddDownloadFinishedHandler(DownloadManagerStopped);
		}
    }

    private static void DownloadManagerStarted(object sender, EventArgs e)
    {
		if (MainWindow.IsRunning())
		{
			notifyIcon.Icon = sesuIcon;

			string toolTipText = LocalizedText.NotifySystrayPrefix + Constants.kSesuProductName + LocalizedText.NotifySystrayDownloading;
			// The tooltip is cut to its first 127 characters. For example, a 140-character text
			// keeps characters 0 to 126.
			notifyIcon.Text = toolTipText.Length <= 127 ? toolTipText : toolTipText.Substring(0, 127);
			
			notifyIcon.ContextMenu = upToDateMenu;
			notifyIcon.IconVisibility = NotifyIconVisibility.Visible;
		}
	}

    private static void DownloadManagerStopped(object sender, EventArgs e)
    {
        // Hides the icon only if it still shows the download image. If UpdateTrayIconState set an
        // update image in the meantime, the icon stays visible.
        if (notifyIcon.Icon == sesuIcon)
        {
            notifyIcon.IconVisibility = NotifyIconVisibility.Hidden;
        }
    }

    // No Parameter overload for OnNotifyIconClicked to be able to subscribe in standard context menu
    private static void OnNotifyIconClicked(object sender, RoutedEventArgs e)
    {
        // Passing null selects the MouseButtonEventArgs overload because it is the more specific
        // type, so menu clicks run the same code as icon clicks.
        OnNotifyIconClicked(sender, null);
    }

	private static void NotifyIconClickOnNotificationSettings(object sender, RoutedEventArgs e)
	{
		OnNotifyIconClicked(sender, null);
	}

	private static void LaunchAboutPopup(object sender, RoutedEventArgs e)
    {
        if (GetMainWindow() != null)
        {
            GetMainWindow().ShowAbout();
        }
    }

    private static void OnNotifyIconClicked(object sender, MouseButtonEventArgs e)
    {
        if (GetMainWindow() != null)
        {
            // Unless the last check reported no internet, the window is asked to check again.
            // Otherwise the update host is informed and the window is shown. The notification is
            // cleared in both cases.
            if (UpdateManager.LastCheckForUpdatesResult != CheckForUpdatesResult.NoInternet)
            {
				GetMainWindow().CheckAgainForUpdates();
			}
            else
            {
				UpdateHost.GetInstance().Inform(InformOnUpdateKind.TrayIconClicked, false);
				GetMainWindow().ShowWindow(true);
			}

			UpdateHost.GetInstance().ClearNotification();
		}
    }

    // Setup system tray icon to reflect what is available. This is the public entry point for reflecting application state.
    public static void UpdateTrayIconState()
    {
        BitmapFrame icon = null;
        // Critical updates take priority over ordinary ones, and ordinary ones take priority over
        // the no-updates state. Each branch sets the tooltip and the menu.
        if (UpdateManager.HasCriticalUpdates)
        {
            icon = criticalUpdatesRecommendedIcon;

			notifyIcon.Text = LocalizedText.NotifySystrayPrefix + Constants.kSesuProductName + LocalizedText.NotifySystrayAvailableCritical;
            notifyIcon.ContextMenu = sesuStandardMenu;
        }
        else if (UpdateManager.AvailableUpdates.Count > 0)
        {
            icon = updatesRecommendedIcon;

			notifyIcon.Text = LocalizedText.NotifySystrayPrefix + Constants.kSesuProductName + LocalizedText.NotifySystrayAvailable;
            notifyIcon.ContextMenu = sesuStandardMenu;
        }
        else if (UpdateManager.LastCheckForUpdatesResult != CheckForUpdatesResult.NoInternet)
        {
            icon = noUpdatesRecommendedIcon;

			notifyIcon.Text = LocalizedText.NotifySystrayPrefix + StringDecoder.GetEntry196();
            notifyIcon.ContextMenu = noInternetMenu;
        }

        if (icon != null)
        {
            notifyIcon.Icon = icon;
            notifyIcon.IconVisibility = NotifyIconVisibility.Visible;
        }

        // Stores whether an image was chosen. ApplyTrayIconSetting reads this flag back.
        RegistryUtilities.WriteSettingToRegistry(Constants.kNotifyIconKeyName, icon != null);
    }

    public static void HideTrayIcon()
    {
        // Also clears the stored flag, so a later ApplyTrayIconSetting keeps the icon hidden.
        notifyIcon.IconVisibility = NotifyIconVisibility.Hidden;
        RegistryUtilities.WriteSettingToRegistry(Constants.kNotifyIconKeyName, false);
    }

    public static void ApplyTrayIconSetting()
    {
        var notifyIconStateSaved = RegistryUtilities.ReadSettingFromRegistry(Constants.kNotifyIconKeyName, false);
        Global.Log.Info("NotifyIcon state from registry: " + notifyIconStateSaved);
        // The state is rebuilt from UpdateManager only when the stored flag is true. Otherwise the
        // icon is hidden and the flag is left as it is.
        if (notifyIconStateSaved)
        {
            UpdateTrayIconState();
        }
        else
        {
            notifyIcon.IconVisibility = NotifyIconVisibility.Hidden;
        }
    }
}
