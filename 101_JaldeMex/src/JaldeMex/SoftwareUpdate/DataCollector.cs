/*
 * Gathers machine, user, locale and settings facts into a local profile store owned by a
 * SesuDataCollector, then uploads that profile whenever the activation state allows it. Hardware
 * values go to the hardware section, general values to the general section, settings to the
 * settings section, and runtime values to their own section. SendProfileDataAndMonitorRuntimeQueue
 * runs the three collect-and-upload passes in order and then blocks its thread in
 * MonitorRuntimeQueue. From then on, values queued by EnqueueRuntimeProfileValue (including those
 * raised by the statistic event the constructor subscribes to) are drained into the profile every
 * cycle and uploaded. Static fields (cycle time, pending-upload flag, added counter, last
 * instance) are shared by all instances.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.DirectoryServices.AccountManagement;
using System.DirectoryServices.ActiveDirectory;
using System.Globalization;
using System.IO;
using System.Management;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Windows;
using Microsoft.Win32;
using App.Resources;
using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;
using JaldeMex.SutContracts;
using JaldeMex.SesuDataCollectorBrick;

namespace JaldeMex.SoftwareUpdate
{
   public class DataCollector
   {
      #region Data Members
      public const string ImplicitDownloadError = "ImplicitDownloadError";
      public const string CyclicChecksTotal = "CyclicChecksTotal";
      public const string CyclicChecksFailed = "CyclicChecksFailed";
      public const string HiddenUpdates = "HiddenUpdates";
      public const string InvalidSignature = "InvalidSignature";
      public const string UnexpectedPingError     = "UnexpectedPingError";
      public static DataCollector LastInstanciated = null;
      
      readonly JaldeMex.SesuDataCollectorBrick.SesuDataCollector sesuDataCollector;
      /// <summary>
      /// Prepended to the default and error results of the admin-group checks, but not to the plain
      /// member/non-member results.
      /// </summary>
      readonly string adminGroupPrefix = StringDecoder.yc();
      /// <summary>
      /// Accumulators filled by GetFncClientIdsFromSubFolder; GetFncClientIds resets both at the
      /// start of each call, so they only hold the latest scan.
      /// </summary>
      string fncClientIds = string.Empty;
      string fncClientIdErrors = string.Empty;
      /// <summary>
      /// Thread-safe queue, so producers on any thread can enqueue while the monitor thread drains
      /// it.
      /// </summary>
      readonly ConcurrentQueue<RuntimeProfileItem> runtimeQueue = new ConcurrentQueue<RuntimeProfileItem>();
      /// <summary>
      /// Checked only between sleeps, so after StopRuntimeQueueMonitor the loop can run for up to
      /// one more cycle.
      /// </summary>
      bool stopRuntimeQueueMonitor = false;
      /// <summary>
      /// Static, so it counts items added through every instance, while the read counters below are
      /// per instance.
      /// </summary>
      static int numItemsAddedToRuntimeQueue        = 0;
      int numItemsReadFromRuntimeQueue               = 0;
      int numImplicitDownloadErrorsReadFromRuntimeQueue               = 0;
      string lastValueReadFromRuntimeQueue            = null;
      
      
      #endregion Data Members
      
      
      #region Constructor
      /// <summary>
      /// cTor.
      /// </summary>
      public DataCollector()
      {
         // The profile store lives in DataCollectorFncStoragePath and uploads through the proxy
         // read from the registry at construction time; later proxy changes are not picked up by
         // this instance.
         string sesuVersionForProfileUpload = Global.GetSesuVersionForProfileUpload();
         ProxyDescription proxy = RegistryUtilities.GetProxyDescription();
         sesuDataCollector = new JaldeMex.SesuDataCollectorBrick.SesuDataCollector(new DirectoryInfo(DataCollectorFncStoragePath), Constants.ProductCodeSesu, sesuVersionForProfileUpload, proxy.ProxyAddress, proxy.ProxyCredential);
         // A second instance is logged as an error but still replaces LastInstanciated, so the
         // newest instance wins.
         if(LastInstanciated != null)
         {
            Global.Log.Error(StringDecoder.yd());
         }
         LastInstanciated = this;
         // Each instance subscribes to the static event, so every live instance queues its own
         // copy of each statistic.
         UpdateManagerStatistic.StatisticReadyToUpload += OnStatisticReadyToUpload;
      }
      #endregion Constructor
      
      #region Data Members
      /// <summary>
      /// Ten minutes between queue checks unless SpeedupRuntimeQueueCycleTime lowers it to ten
      /// seconds.
      /// </summary>
      static TimeSpan runtimeMonitorCycleTime = new TimeSpan(0, 10, 0);
      /// <summary>
      /// Static and set when an upload attempt throws, so the next cycle uploads even if nothing
      /// new was queued.
      /// </summary>
      static bool uploadPending = false;
      public static string DataCollectorFncStoragePath
      {
         get { return Path.Combine(Constants.FncStoragePath, StringDecoder.yb()); }
      }
      #endregion Data Members

      #region Methods
      static bool IsUploadActivated()
      {
         // A new ActivationState is created on each call, so each upload decision sees the current
         // activation state.
         global::ActivationState pConfig = new global::ActivationState();
         return pConfig.IsActivated;
      }
      
      public void SendProfileDataAndMonitorRuntimeQueue()
      {
         Global.Log.Debug(StringDecoder.ye());
         // The three passes share one try, so an exception escaping one pass skips the passes
         // after it; the monitor still starts afterwards.
         try
         {
            CollectAndUploadGeneralData();
            CollectAndUploadHardwareData();
            CollectAndUploadSettings();
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.yf(), ex);
         }

         // Blocks this thread until StopRuntimeQueueMonitor is called.
         MonitorRuntimeQueue();
      }
      
      public void CollectAndUploadHardwareData()
      {
         // CollectHardwareData and CollectOsData catch their own failures, so a failed WMI query
         // only leaves its values unset; CollectMachineStatistics has no catch and can abort the
         // upload.
         CollectHardwareData();
         CollectOsData();
         CollectMachineStatistics();
         if(IsUploadActivated())
            sesuDataCollector.Profile.UploadProfileData(false);
      }
      private void CollectMachineStatistics()
      {
         // Values are written with the current culture's ToString, so the decimal separator
         // follows the user's locale.
         AddCreateValue(StringDecoder.yg(), SystemParameters.PrimaryScreenHeight.ToString());
         AddCreateValue(StringDecoder.yh(), SystemParameters.PrimaryScreenWidth.ToString());
         AddCreateValue(StringDecoder.yi(), SystemParameters.VirtualScreenHeight.ToString());
         AddCreateValue(StringDecoder.yj(), SystemParameters.VirtualScreenWidth.ToString());
      }

      
      private void CollectOsData()
      {
         try
         {
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(StringDecoder.yk());
            // Only the first ManagementObject returned is read; the break stops the loop after it.
            foreach (ManagementBaseObject item in searcher.Get())
            {
               if (item is ManagementObject os)
               {
                  // A null property makes ToString throw, which lands in the catch and leaves this
                  // value unwritten.
                  AddCreateValue(StringDecoder.yl(), os[StringDecoder.ym()].ToString());
                  break;
               }
            }
            searcher.Dispose();
         }
         catch( Exception ex)
         {
            Global.Log.Error(StringDecoder.ManagementQueryErrorMessage(), ex);
         }
      }

      private void CollectHardwareData()
      {
         try
         {
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(StringDecoder.yo());
            foreach (ManagementBaseObject sqls in searcher.Get())
            {
               if (sqls is ManagementObject sql)
               {
                  AddCreateValue(StringDecoder.yp(), sql[StringDecoder.yq()].ToString());
                  AddCreateValue(StringDecoder.yr(), sql[StringDecoder.ys()].ToString());

                  // Convert.ToInt32 turns a null property into 0, so a missing value takes the
                  // case-0 branch; codes 4, 7, 8 and anything above 9 fall to the default text.
                  switch (Convert.ToInt32(sql[StringDecoder.yt()]))
                  {
                     case 0:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.yv());
                        break;
                     case 1:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.yw());
                        break;
                     case 2:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.yx());
                        break;
                     case 3:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.yy());
                        break;
                     case 5:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.yz());
                        break;
                     case 6:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.za());
                        break;
                     case 9:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.zb());
                        break;
                     default:
                        AddCreateValue(StringDecoder.yu(), StringDecoder.zc());
                        break;
                  }
                  // Only the first matching management object is recorded.
                  break;
               }
            }
            searcher.Dispose();
         }
         catch( Exception ex)
         {
            Global.Log.Error(StringDecoder.ManagementQueryErrorMessage(), ex);
         }
      }

      private void AddCreateValue(string name, string value)
      {
         // Every hardware value lands in the same profile section; writing an existing name again
         // goes through CreateProfileData with the new value.
         sesuDataCollector.Profile.CreateProfileData(StringDecoder.HardwareProfileSection(), name, value);
      }

      public void CollectAndUploadGeneralData()
      {
         // An empty result means the scale could not be read, and the value is then left out
         // instead of being written empty.
         string scalingPercentage = GetScalingPercentage();
         if (!string.IsNullOrEmpty(scalingPercentage))
         {
            AddOrUpdateProfileValue(StringDecoder.ze(), scalingPercentage);
         }
         AddOrUpdateProfileValue(StringDecoder.zf(), Environment.OSVersion.VersionString);
         AddOrUpdateProfileValue(StringDecoder.zg(), GetFriendlyOperatingSystemNameWithFallBack());
         AddOrUpdateProfileValue(StringDecoder.zh(), RegistryUtilities.GetWindowsReleaseId());
         AddOrUpdateProfileValue(StringDecoder.zi(), Environment.Is64BitOperatingSystem.ToString(CultureInfo.InvariantCulture));
         AddOrUpdateProfileValue(StringDecoder.zj(), Environment.Version.ToString());
         AddOrUpdateProfileValue(StringDecoder.zk(), RegistryUtilities.GetClrVersionFromRegistry());
         AddOrUpdateProfileValue(StringDecoder.zl(), Thread.CurrentThread.CurrentCulture.Name);
         AddOrUpdateProfileValue(StringDecoder.zm(), TimeZoneInfo.Local.DisplayName);
         AddOrUpdateProfileValue(StringDecoder.zn(), GetTimeZoneOffsetString());
         AddOrUpdateProfileValue(StringDecoder.zo(), GetGeoName());
         AddOrUpdateProfileValue(StringDecoder.zp(), GetKeyboardLangString());
         AddOrUpdateProfileValue(StringDecoder.zq(), sesuDataCollector.IsVirtualMachine.ToString(CultureInfo.InvariantCulture));
         // The previously stored hostname value is the input, and AddDNSSuffix prepends any DNS
         // suffixes not yet contained in it before writing it back.
         string prevHostname = sesuDataCollector.Profile.GetProfileDataValue(StringDecoder.GeneralProfileSection(), StringDecoder.HostnameValueName());
         AddOrUpdateProfileValue(StringDecoder.HostnameValueName(), AddDNSSuffix(prevHostname));
         CollectAcrobatInfo();
         AddOrUpdateProfileValue(StringDecoder.zt(), CheckIfUserIsInAdminGroup());
         AddOrUpdateProfileValue(StringDecoder.zu(), CheckIfSesuIsInstalledInSpecialFolder());
         AddOrUpdateProfileValue(StringDecoder.zv(), GetFncClientIds());
         // Upload happens only after all general values are written, so one upload carries the
         // whole set.
         if(IsUploadActivated())
            sesuDataCollector.Profile.UploadProfileData(false);
      }

      private static String GetFriendlyOperatingSystemNameWithFallBack()
      {
         try
         {
            // Expands the format through the Windows branding API; any exception, for example when
            // the native entry point cannot be loaded, falls back to the registry name.
            return BrandingFormatString(StringDecoder.zw());
         }
         catch (Exception ex)
         {
            Global.Log.Warn(StringDecoder.zx(), ex);
            return RegistryUtilities.GetFriendlyOperatingSystemName();
         }
      }
      
      private String GetTimeZoneOffsetString()
      {
         string timeZoneOffsetString;
         try
         {
            // A fixed date is used so the result does not change with the current daylight-saving
            // state; for a +5:30 zone TotalHours is 5.5.
            TimeSpan ts = TimeZoneInfo.Local.GetUtcOffset(new DateTime(2017, 1, 1));
            double hours = ts.TotalHours;
            NumberFormatInfo numberFormat = new CultureInfo(StringDecoder.zy(), false).NumberFormat;
            // One decimal digit applies to format specifiers that take their precision from
            // NumberDecimalDigits.
            numberFormat.NumberDecimalDigits = 1;
            timeZoneOffsetString = hours.ToString(StringDecoder.zz(), numberFormat);
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.aaa(), ex);
            // On failure the profile gets the error prefix plus the message instead of an offset.
            timeZoneOffsetString = StringDecoder.ErrorValuePrefix() + ex.Message;
         }
         return timeZoneOffsetString;
      }


      private static String GetScalingPercentage()
      {
         ScreenScaleHolder scaleHolder = new ScreenScaleHolder();
         string scale = string.Empty;
         // Starts at -1 so that if the dispatched call fails or finds no window the check below
         // yields an empty string.
         scaleHolder.Scale = -1.0;
         try
         {
            // PresentationSource must be read on the UI thread, so the work is marshalled there
            // synchronously and its result is passed back through the holder, because an Action
            // cannot return a value.
            Application.Current.Dispatcher.Invoke(new Action(scaleHolder.GetFakePixelPerDipScaled));

            if (scaleHolder.Scale > 0)
            {
               // Rounds the device scale to the nearest quarter and converts it to percent: 1.25
               // becomes 5, and 5 / 0.04 gives 125; 1.3 rounds to 5 and also gives 125.
               scale = Convert.ToString(Convert.ToInt32(Math.Round(scaleHolder.Scale * 4, 0) / 0.04), CultureInfo.InvariantCulture);
            }
         }
         catch(Exception ex)
         {
            Global.Log.Error(StringDecoder.aac(), ex);
         }
         return scale;
      }

      private static double GetFakePixelPerDip()
      {
         double fakeScaled = -1.0;
         try
         {
            // Without an application or main window there is no visual to ask, so -1 is returned.
            if (Application.Current?.MainWindow != null)
            {
               PresentationSource source = PresentationSource.FromVisual(Application.Current.MainWindow);
               if (source != null)
               {
                  // M11 of the device transform is the horizontal device-pixels-per-DIP factor,
                  // for example 1.5 at 144 DPI.
                  fakeScaled = source.CompositionTarget.TransformToDevice.M11;
               }
            }
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.aad(), ex);
         }
         return fakeScaled;
      }

      private static string GetGeoName()
      {
         // The geo type passed to GetGeoInfo, named as the ISO three-letter form.
         const int geoIso3 = 5;
         string geoName;
         try
         {
            int geoId       = NativeMethods.GetUserGeoIDWrapper(NativeMethods.GeoClass.GEOCLASS_NATION);
            int lcId        = NativeMethods.GetUserDefaultLCIDWrapper();
            // The capacity is passed as the buffer length, so the native call can write at most
            // 100 characters.
            StringBuilder stringBuilder = new StringBuilder(100);
            NativeMethods.GetGeoInfoWrapper(geoId, geoIso3, stringBuilder, stringBuilder.Capacity, lcId);
            // Trimmed because the buffer may carry padding around the code.
            geoName = stringBuilder.ToString().Trim();
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.aae(),  ex);
            geoName = StringDecoder.ErrorValuePrefix() + ex.Message;
         }
         return geoName;
      }

      private static string GetKeyboardLangString()
      {
         string keyboardLanguageString;
         try
         {
            int task = NativeMethods.GetWindowThreadPRocessIdWrapper(NativeMethods.GetForegroundWindowWrapper(), IntPtr.Zero);
            // The low 16 bits of a keyboard layout handle are the language identifier, e.g. 0x0409
            // gives CultureInfo(1033), shown as en-US.
            int currentKeyboard = NativeMethods.GetKeyboardLayoutWrapper(task).ToInt32() & 0xFFFF;
            // A zero language id cannot build a CultureInfo, so a fixed text is used instead.
            if (currentKeyboard == 0)
            {
               keyboardLanguageString = StringDecoder.aaf();
            }
            else
            {
               keyboardLanguageString = new CultureInfo(currentKeyboard).ToString();
            }
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.aag(), ex);
            keyboardLanguageString = StringDecoder.ErrorValuePrefix() + ex.Message;
         }
         return keyboardLanguageString;
      }

      private void CollectAcrobatInfo()
      {
         // Both results start with the same default, which is reported unchanged when the key has
         // no usable value.
         string acrobatClassesRootPath = StringDecoder.aah();               
         string acrobatProductVersion  = StringDecoder.aah();
         RegistryKey rKey = null;
         string value = string.Empty;
         try
         {
            // A missing key returns null, and the GetValue call below then throws and is reported
            // through the catch.
            rKey                 = Registry.ClassesRoot.OpenSubKey(StringDecoder.aai(), false);
            // GetValue(null) reads the key's default value, and lowering it makes the searches
            // below case-insensitive.
            value = rKey.GetValue(null).ToString().ToLower();
            
            if ( string.IsNullOrEmpty(value) == false)
            {
               int indexOfExp = value.LastIndexOf(StringDecoder.aaj());
               // Requires the token after position 0; a value without it, or starting with it,
               // keeps the defaults.
               if (indexOfExp > 0)
               {
                  string expectedPathOfAcrobat = string.Empty;
                  // When the value starts with the checked prefix, the first character is skipped
                  // before the path is cut.
                  if (value.StartsWith(StringDecoder.aak()))
                  {
                     expectedPathOfAcrobat = value.Substring(1, indexOfExp+3);
                  }
                  else
                  {
                     expectedPathOfAcrobat = value.Substring(0, indexOfExp+3);
                  }

                  string pathToACRORD32 = Path.GetFileName(expectedPathOfAcrobat);
                  if (string.IsNullOrEmpty(pathToACRORD32) == false)
                  {
                     indexOfExp           = pathToACRORD32.LastIndexOf(StringDecoder.aaj());
                     // The file name is cut at its last token occurrence to get the name without
                     // it.
                     acrobatClassesRootPath = pathToACRORD32.Substring(0, indexOfExp);
                     // The product version comes from the file's version resource at the extracted
                     // path.
                     acrobatProductVersion  = FileVersionInfo.GetVersionInfo(expectedPathOfAcrobat).ProductVersion;
                  }
               }
            }
         }
         catch (Exception ex)
         {
            // The error text includes the exception type, message and raw registry value,
            // shortened to fit the profile.
            acrobatProductVersion = ShrinkIfToLongForProfile(StringDecoder.aal() + ex.GetType()?.ToString() + StringDecoder.aam() + ex.Message + StringDecoder.aan() + value);
         }
         finally
         {
            // close registry or we make noice
            rKey?.Close();
         }

         AddOrUpdateProfileValue(StringDecoder.aao(), acrobatClassesRootPath);
         AddOrUpdateProfileValue(StringDecoder.aap(), acrobatProductVersion);
      }

      /// <summary>
      /// Despite its name it always calls CreateProfileData, the same call used for new and
      /// existing names.
      /// </summary>
      private void AddOrUpdateProfileValue(string name, string value)
      {
         sesuDataCollector.Profile.CreateProfileData(StringDecoder.GeneralProfileSection(), name, value);
      }

      private static string AddDNSSuffix(string hostname)
      {
         // Null becomes empty so Contains below cannot throw.
         if ( string.IsNullOrEmpty(hostname)) { hostname = string.Empty; }
         string ret = hostname;
         try
         {
            NetworkInterface[] netInterfaces = NetworkInterface.GetAllNetworkInterfaces();
            List<string> domainList          = new List<string>();
            foreach (NetworkInterface n in netInterfaces)
            {
               IPInterfaceProperties ipProps = n.GetIPProperties();
               // Interfaces without a DNS suffix contribute nothing.
               if (ipProps != null && string.IsNullOrEmpty(ipProps.DnsSuffix) == false)
               {
                  domainList.Add(ipProps.DnsSuffix);
               }
            }
        
            foreach (string domain in domainList)
            {
               // Each suffix is prepended only if not already contained: "pc" with suffixes "a.b"
               // and "a.b" becomes suffix, separator, "pc" once, because the second pass finds
               // "a.b" already present.
               if( domain.Length > 0 && ret.Contains(domain) == false)
               {
                  ret = domain + StringDecoder.aaq() + ret;
               }
            }
         }
         catch (Exception ex)
         {
            // On failure the hostname itself is replaced by the error text, not kept.
            ret = ShrinkIfToLongForProfile(StringDecoder.aal() + ex.GetType()?.ToString() + StringDecoder.aar() + ex.Message);
         }
         

         return ret;
      }
      
      public String CheckIfUserIsInAdminGroup()
      {
         // Default result if no identity can be read at all.
         string isUserMemberOfAdminGroup = adminGroupPrefix + StringDecoder.aas();
         try
         {
            // Disposed after use because WindowsIdentity holds a token handle.
            using (WindowsIdentity currentUser = WindowsIdentity.GetCurrent())
            {
               Global.Log.Info(StringDecoder.aat() + currentUser.Name);
               isUserMemberOfAdminGroup = CheckUserInAdminGroup(currentUser.Name);
            }
         }
         catch (Exception ex)
         {
            Global.Log.Info(StringDecoder.aau(), ex);
            // Error results are shortened so they fit the profile's length limit.
            isUserMemberOfAdminGroup = ShrinkIfToLongForProfile(adminGroupPrefix + StringDecoder.aav() + ex.Message);
         }
         Global.Log.Info(StringDecoder.aaw() + isUserMemberOfAdminGroup);
         return isUserMemberOfAdminGroup;
      }
      
      private String CheckUserInAdminGroup(string userName)
      {
         // Kept when the user cannot be resolved in either context.
         string isUserMemberOfAdminGroup = adminGroupPrefix + StringDecoder.aax();
         PrincipalContext pctx           = null;
         try
         {
            // Throws ActiveDirectoryObjectNotFoundException on machines not joined to a domain,
            // which skips the domain context.
            Domain.GetComputerDomain();
            try
            {
               // A domain controller that cannot be reached leaves pctx null, so the machine
               // context is tried next.
               pctx = new PrincipalContext(ContextType.Domain);
            }
            catch (PrincipalServerDownException pex)
            {
               Global.Log.Info(StringDecoder.aay(), pex);
            }
         }
         catch (ActiveDirectoryObjectNotFoundException adex)
         {
            Global.Log.Info(StringDecoder.aaz(), adex);
         }
         catch (Exception ex)
         {
            Global.Log.Info(StringDecoder.aba(), ex);
         }
         
         // Falls back to the local machine's accounts whenever no domain context could be made.
         if (pctx == null)
         {
            try
            {
               Global.Log.Info(StringDecoder.abb());
               pctx = new PrincipalContext(ContextType.Machine);
            }
            catch (Exception ex)
            {
               Global.Log.Info(StringDecoder.abc(), ex);
               isUserMemberOfAdminGroup = ShrinkIfToLongForProfile(adminGroupPrefix + StringDecoder.abd() + ex.Message);
            }
         }
         
         if (pctx != null)
         {
            UserPrincipal up = null;

            try
            {
               // Returns null when the user is not found, leaving the result as set so far.
               up = UserPrincipal.FindByIdentity(pctx, userName);
            }
            catch (Exception ex)
            {
               Global.Log.Info(StringDecoder.abe(), ex);
               isUserMemberOfAdminGroup = ShrinkIfToLongForProfile(adminGroupPrefix + StringDecoder.abf() + ex.Message);
            }

            if (up != null)
            {
               // Once the user is found, the non-member result is set before the group scan may
               // upgrade it.
               isUserMemberOfAdminGroup = StringDecoder.abg();
               // Authorization groups include groups reached through nesting, not only direct
               // memberships.
               PrincipalSearchResult<Principal> groupList = up.GetAuthorizationGroups();

               foreach (Principal p in groupList)
               {
                  // Any one of the four administrator SIDs is enough; the loop stops at the first
                  // hit.
                  if (p.Sid.IsWellKnown(WellKnownSidType.BuiltinAdministratorsSid) ||
                      p.Sid.IsWellKnown(WellKnownSidType.AccountDomainAdminsSid) ||
                      p.Sid.IsWellKnown(WellKnownSidType.AccountAdministratorSid) ||
                      p.Sid.IsWellKnown(WellKnownSidType.AccountEnterpriseAdminsSid))
                  {
                     isUserMemberOfAdminGroup = StringDecoder.abh();
                     break;
                  }
               }
            }
         }
         return isUserMemberOfAdminGroup;
      }

      private static String CheckIfSesuIsInstalledInSpecialFolder()
      {
         string isInstallationInSpecialFolder;
         try
         {
            string folderOfSesu = Global.GetExecutingAssemblyDirectory();
            // In a 32-bit process on 64-bit Windows this is the x86 program folder, so a 64-bit
            // install path would not match.
            string programFiles   = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            // A case-insensitive prefix test, so any folder below the program folder counts.
            if (folderOfSesu.StartsWith(programFiles, StringComparison.CurrentCultureIgnoreCase))
            {
               isInstallationInSpecialFolder = StringDecoder.abh();
            }
            else
            {
               // Otherwise the actual folder is reported, shortened to fit the profile.
               isInstallationInSpecialFolder = ShrinkIfToLongForProfile(StringDecoder.abi() + folderOfSesu);
            }
         }
         catch (Exception ex)
         {
            Global.Log.Info(StringDecoder.abj(), ex);
            isInstallationInSpecialFolder = ShrinkIfToLongForProfile(StringDecoder.abi() + ex.Message);
         }

         Global.Log.Info(StringDecoder.abk() + isInstallationInSpecialFolder);
         return isInstallationInSpecialFolder;
      }

      public String GetFncClientIds()
      {
         fncClientIds = String.Empty;
         fncClientIdErrors = String.Empty;
         string ret;
         try
         {
            // The collector's own storage folder is read first, then matching subfolders of the
            // two storage roots.
            GetFncClientIdsFromSubFolder(DataCollectorFncStoragePath);
            var sesuFncfolders = Directory.GetDirectories(Constants.FncStoragePath, StringDecoder.abl());
            foreach (var folder in sesuFncfolders)
            {
               GetFncClientIdsFromSubFolder(folder);
            }
            // An exception here, such as a missing root folder, stops the scan; ids already found
            // are kept and a generic error is appended.
            var sutFncfolders = Directory.GetDirectories(SutGlobals.FncStorageFolder, StringDecoder.abl());
            foreach (var folder in sutFncfolders)
            {
               GetFncClientIdsFromSubFolder(folder);
            }
         }
         catch (Exception ex)
         {
            Global.Log.Info(StringDecoder.abm(), ex);
            if (fncClientIdErrors.Length > 0) fncClientIdErrors += StringDecoder.ValueSeparator();
            fncClientIdErrors += StringDecoder.abo();
         }
         ret = fncClientIds;
         if (fncClientIdErrors.Length > 0)
            ret += StringDecoder.abp() + fncClientIdErrors;

         Global.Log.Info(StringDecoder.abq() + ret);
         // Shortened last, so with long error lists the tail of the errors is the part lost.
         ret = ShrinkIfToLongForProfile(ret);
         return ret;
      }

      private void GetFncClientIdsFromSubFolder(string folder)
      {
         var error = string.Empty;
         var clientFile = Path.Combine(folder, StringDecoder.abr());
         try
         {
            // Each check below only runs if no earlier check set an error, so each folder adds at
            // most one error.
            if (File.Exists(clientFile) == false)
            {
               Global.Log.Error(StringDecoder.abs() + clientFile);
               error = StringDecoder.abt();
            }

            // Files over 102400 bytes (100 KiB) are rejected before reading.
            if (string.IsNullOrEmpty(error) && new FileInfo(clientFile).Length > 100 * 1024)
            {
               Global.Log.Error(StringDecoder.abu() + clientFile);
               error = StringDecoder.abv();
            }

            if (string.IsNullOrEmpty(error))
            {
               int startOfReverseDomainId;
               var fileText       = File.ReadAllText(clientFile);
               var startIndicator = StringDecoder.abw();
               // The id is the text between the start marker and the next end marker, matched
               // case-insensitively.
               startOfReverseDomainId = fileText.IndexOf(startIndicator, 0, StringComparison.InvariantCultureIgnoreCase);
               if (startOfReverseDomainId >= 0)
               {
                  var subStr = fileText.Substring(startOfReverseDomainId + startIndicator.Length);
                  startOfReverseDomainId = subStr.IndexOf(StringDecoder.abx(), 0, StringComparison.InvariantCultureIgnoreCase);
                  if (startOfReverseDomainId >= 0)
                  {
                     var reverseDomainId = subStr.Substring(0, startOfReverseDomainId);
                     // Ids already present in the joined string are not added again.
                     if (fncClientIds.Contains(reverseDomainId) == false)
                     {
                        if (fncClientIds.Length > 0) fncClientIds += StringDecoder.ValueSeparator();
                        fncClientIds += reverseDomainId;
                     }
                  }
                  else
                  {
                     Global.Log.Error(StringDecoder.aby() + clientFile);
                     error = StringDecoder.abz();
                  }
               }
               else
               {
                  Global.Log.Error(StringDecoder.aca() + clientFile);
                  error = StringDecoder.acb();
               }
            }
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.acc() + clientFile);
            Global.Log.Error(StringDecoder.acd() + ex.ToString());
            // The message names the file so the folder with the failure can be identified.
            error = StringDecoder.ace() + ex.Message + StringDecoder.acf() + clientFile;
         }

         if (error.Length > 0)
         {
            // Errors from all folders are joined with the same separator used for ids.
            if (fncClientIdErrors.Length > 0) fncClientIdErrors += StringDecoder.ValueSeparator();
            fncClientIdErrors += error;
         }
      }

      private static string ShrinkIfToLongForProfile(string  origString)
      {
         string ret = origString;
         // Strings up to 410 characters are kept whole; longer ones are cut to 400, e.g. 405 stays
         // 405 and 500 becomes 400.
         if (ret.Length > 410)
            ret = ret.Substring(0, 400);

         return ret;
      }

      private void AddRemoveUpdateProfileList(string name, List<string> list)
      {
         if (list.Count == 0)
         {
            if (sesuDataCollector.Profile.GetProfileDataValue(StringDecoder.ListProfileSection(), name) != null)
            {
               sesuDataCollector.Profile.RemoveProfileDataValue(StringDecoder.ListProfileSection(), name);
            }
         }
         else
         {
            StringBuilder sb = new StringBuilder();
            foreach (var s in list)
            {
               if (sb.Length > 0) sb.Append(';');
               sb.Append(s);
            }

            string csv = sb.ToString();
            if (string.IsNullOrEmpty(csv))
            {
               Global.Log.Error(StringDecoder.ach() + name);
               csv = StringDecoder.aaq();
            }

            sesuDataCollector.Profile.CreateProfileData(StringDecoder.ListProfileSection(), name, csv);
         }
      }
      #endregion Methods
      
      #region Collecting Settings
      public void CollectAndUploadSettings()
      {
         // Reads the live settings view models, so the values match what the settings UI currently
         // holds.
         foreach (ViewModels.Abstracts.IViewModelBase settingsGroup in global::SettingsViewModel.GetInstance().Settings)
         {
            // Only the four group types named in IsSettingsGroupToProcess are recorded.
            if( !IsSettingsGroupToProcess(settingsGroup))
               continue;

            foreach (global::ISettingValue settings in settingsGroup.Settings)
            {
               if( !IsSettingToProcess(settings))
                  continue;
               SetKeyValueFromSettings(settings.SettingsName, settings.Value); 
               Global.Log.InfoFormat(StringDecoder.ack(), settings.SettingsName, settings.Value);
            }

         }

         {
            // The proxy flag is added separately because its view is not among the processed
            // groups.
            global::ProxyEnabledSetting proxyEnabled = ViewModels.Settings.ProxySettingsView.ProxyEnabled;
            SetKeyValueFromSettings(proxyEnabled.SettingsName, proxyEnabled.SettingsValue); 
            Global.Log.InfoFormat(StringDecoder.ack(), proxyEnabled.SettingsName, proxyEnabled.SettingsValue);

            // Has no catch of its own, so a drive error here skips the upload below and propagates
            // to the caller.
            CollectDownloadSettings();
            if( IsUploadActivated())
               sesuDataCollector.Profile.UploadProfileData(false);
         }
      }

      private static Boolean IsSettingsGroupToProcess(ViewModels.Abstracts.IViewModelBase group)
      {
         // Any group not of one of these four types is skipped.
         return group is LanguageSettingsViewModel || group is ViewModels.Settings.DefaultNotificationSettings || group is ViewModels.Settings.DiskCacheSettings || group is ViewModels.Settings.DownloadSettingsView;
      }

      private static Boolean IsSettingToProcess(global::ISettingValue settings)
      {
         bool ret = true;
         // Settings of these three types are left out of the profile even inside processed groups.
         if (settings is global::DownloadSettings || settings is global::ActivationSetting || settings is global::ExcludedSetting)
            ret = false;

         return ret;
      }

      private void CollectDownloadSettings()
      {
         DirectoryInfo downloadFolder = global::SettingsViewModel.GetInstance().DownloadSettings.DownloadLocation; 

         // Drive facts come from the drive that holds the download folder.
         DriveInfo driveInfo = new DriveInfo(downloadFolder.FullName);
         string driveType = driveInfo.DriveType.ToString();
         SetKeyValueFromSettings(StringDecoder.acl(), driveType);
         string defaultDownloadFolder = global::DownloadSettings.DefaultDownloadFolder;
         // True when the folder equals the default download folder, compared without case.
         bool isCustomDownload = downloadFolder.FullName.Equals(defaultDownloadFolder, StringComparison.OrdinalIgnoreCase);
         SetKeyValueFromSettings(StringDecoder.acm(), isCustomDownload);
         string systemRoot = Path.GetPathRoot(Environment.SystemDirectory);
         // Compares the folder's root with the root of the Windows system directory, e.g. C:\ for
         // both.
         bool isDownloadOnCdriveRoot = downloadFolder.Root.FullName.Equals(systemRoot, StringComparison.OrdinalIgnoreCase);
         SetKeyValueFromSettings(StringDecoder.acn(), isDownloadOnCdriveRoot);

         // 1073741824 is 2^30, so 536870912000 bytes gives 500; integer division drops the
         // fraction.
         long sizeInGB = driveInfo.TotalSize / 1073741824;
         SetKeyValueFromSettings(StringDecoder.aco(), sizeInGB);
         long freeSpaceInGB = driveInfo.TotalFreeSpace / 1073741824;
         SetKeyValueFromSettings(StringDecoder.acp(), freeSpaceInGB);
         long defaultMaxBackUpSizeInMb = ViewModels.Settings.DiskCacheSettings.DefaultCacheSizeLimit();
         // long.MaxValue is recorded as 0 so an unlimited setting does not show as a huge number.
         if (defaultMaxBackUpSizeInMb == long.MaxValue)
         {
            defaultMaxBackUpSizeInMb = 0L; // reset max value to 0
         }
         else
         {
            // Divides by 2^20, so 2147483648 becomes 2048.
            defaultMaxBackUpSizeInMb /= 1048576L;
         }
         SetKeyValueFromSettings(StringDecoder.acq() , defaultMaxBackUpSizeInMb);
      }
      
      private void SetKeyValueFromSettings( string key, object value )
      {
         // Convert.ToString uses the current culture and turns null into an empty string.
         string valueObject = Convert.ToString(value);
         sesuDataCollector.Profile.CreateProfileData(StringDecoder.SettingsProfileSection(), key, valueObject);
      }
      #endregion Collecting Settings
      
      #region Runtime Queue Monitoring

      public void StopRuntimeQueueMonitor()
      {
         stopRuntimeQueueMonitor = true;
      }
      
      public static int NumItemsAddedToRuntimeQueue
      {
         get { return numItemsAddedToRuntimeQueue; }
      }
      private static void SetNumItemsAddedToRuntimeQueue(int value)
      {
         numItemsAddedToRuntimeQueue = value;
      }
      
      public int NumItemsReadFromRuntimeQueue
      {
         get { return numItemsReadFromRuntimeQueue; }
      }
      private void SetNumItemsReadFromRuntimeQueue( int value )
      {
         numItemsReadFromRuntimeQueue = value;
      }

      public int NumImplicitDownloadErrorsReadFromRuntimeQueue
      {
         get { return numImplicitDownloadErrorsReadFromRuntimeQueue; }
      }
      private void SetNumImplicitDownloadErrorsReadFromRuntimeQueue(int value)
      {
         numImplicitDownloadErrorsReadFromRuntimeQueue = value;
      }

      public string LastValueReadFromRuntimeQueue
      {
         get { return lastValueReadFromRuntimeQueue; }
      }
      private void SetLastValueReadFromRuntimeQueue(string value)
      {
         lastValueReadFromRuntimeQueue = value;
      }

      
      public static void SpeedupRuntimeQueueCycleTime()
      {
         // Static, so every running monitor uses the ten-second cycle from its next sleep; nothing
         // shown resets it.
         runtimeMonitorCycleTime = new TimeSpan(0,0,10);
      }
      
      /// <summary>
      /// Is invoked in SendProfileDataAndMonitorRuntimeQueue
      /// </summary>
      public void MonitorRuntimeQueue()
      {
         // Speedup mode shortens the cycle before the first sleep, so it applies from the first
         // check on.
         if (Global.AreSesuCyclesInSpeedupMode())
         {
            SpeedupRuntimeQueueCycleTime();
         }

         Global.Log.Info(StringDecoder.acs() + runtimeMonitorCycleTime.TotalSeconds.ToString());
         while (!stopRuntimeQueueMonitor)
         {
            // The first drain happens only after one full cycle, and the stop flag is checked only
            // after each sleep.
            Thread.Sleep((int)runtimeMonitorCycleTime.TotalMilliseconds);
            // Runs when values are waiting or an earlier upload failed and must be retried.
            if (!runtimeQueue.IsEmpty || uploadPending)
            {
               DequeueProfileValuesAndUpload();
            }
         }
         Global.Log.Info(StringDecoder.act());
      }

      private void DequeueProfileValuesAndUpload()
      {
         try
         {
            bool workdone = false;
            // Counted once up front, so items added while draining wait for the next cycle instead
            // of extending this one.
            int queueCount = runtimeQueue.Count;
            for (var i = 0; i < queueCount; i++)
            {
               if (runtimeQueue.TryDequeue(out var element))
               {
                  Global.Log.InfoFormat(StringDecoder.acu(), element.Name, element.Value);
                  // Each value is written to the profile before the upload, so a failed upload
                  // leaves it stored locally.
                  sesuDataCollector.Profile.CreateProfileData(StringDecoder.acv(), element.Name, element.Value);
                  SetLastValueReadFromRuntimeQueue(element.Value);
                  int value = NumItemsReadFromRuntimeQueue;
                  SetNumItemsReadFromRuntimeQueue(value + 1);
                  // Counts items whose name matches the decoded key, separately from the total.
                  if (string.IsNullOrEmpty(element.Name) == false && element.Name.Equals(StringDecoder.acw()))
                  {
                     value = NumImplicitDownloadErrorsReadFromRuntimeQueue;
                     SetNumImplicitDownloadErrorsReadFromRuntimeQueue(value + 1);
                  }
                  workdone = true;
               }
            }

            if (workdone || uploadPending)
            {
               // When upload is not activated, the values stay in the profile and uploadPending is
               // unchanged.
               if (IsUploadActivated())
               {
                  Global.Log.Info(StringDecoder.acx() + queueCount + StringDecoder.acy() + uploadPending);
                  sesuDataCollector.Profile.UploadProfileData(false);
                  // Cleared only after UploadProfileData returns without throwing.
                  uploadPending = false;
               }
            }
         }
         catch (Exception ex)
         {
            Global.Log.Error(StringDecoder.acz(), ex);
            // Marks the upload for retry on the next cycle even if the queue is then empty.
            uploadPending = true;
         }
      }

      
      public void EnqueueRuntimeProfileValue(string name, string value)
      {
         // An empty name would make an unnamed profile entry, so it is rejected with an
         // ArgumentException.
         if (string.IsNullOrEmpty(name))
         {
            throw new ArgumentException(StringDecoder.ada());
         }
         runtimeQueue.Enqueue(new RuntimeProfileItem(){Name = name, Value = value});
         // The read-then-set increment is not atomic, so concurrent enqueues can undercount.
         SetNumItemsAddedToRuntimeQueue(NumItemsAddedToRuntimeQueue+1);
      }
      
      private void OnStatisticReadyToUpload(object sender, StatisticReadyToUploadEventArgs e)
      {
         if (e != null)
         {
            // Totals are sent as plain integer strings in the current culture.
            EnqueueRuntimeProfileValue(StringDecoder.adb(),  e.NumCyclicChecksTotal.ToString());
            EnqueueRuntimeProfileValue(StringDecoder.adc(), e.NumCyclicChecksFailed.ToString());
            // A null list sends no hidden-updates value, while an empty list sends "0".
            if (e.HiddenUpdateIds != null)
            {
               var builder = new StringBuilder();
               builder.Append(e.HiddenUpdateIds.Count.ToString());
               if (e.HiddenUpdateIds.Count > 0)
               {
                  builder.Append(StringDecoder.ade());
                  // Builds the count, a marker, then ids separated without a trailing separator:
                  // ids x and y give "2", marker, "x", separator, "y".
                  for (int i = 0; i < e.HiddenUpdateIds.Count; i++)
                  {
                     builder.Append(e.HiddenUpdateIds[i]);
                     if (i < e.HiddenUpdateIds.Count - 1)
                     {
                        builder.Append(StringDecoder.adf());
                     }
                  }
               }
               EnqueueRuntimeProfileValue(StringDecoder.adg(), builder.ToString());
            }

         }
      }
      #endregion Runtime Queue Monitoring
      /// <summary>
      /// Lets the UI-thread call hand its result back, since Dispatcher.Invoke with an Action
      /// cannot return a value.
      /// </summary>
      private sealed class ScreenScaleHolder
      {
         public double Scale;
         public void GetFakePixelPerDipScaled()
         {
            Scale = GetFakePixelPerDip();
         }
      }

      /// <summary>
      /// Internal setters allow only this assembly to fill items, as EnqueueRuntimeProfileValue
      /// does with an object initializer.
      /// </summary>
      private sealed class RuntimeProfileItem
      {
         string name;
         string value;
         public string Name
         {
            get { return name; }
            internal set { name = value; }
         }
         public string Value
         {
            get { return this.value; }
            internal set { this.value = value; }
         }
      }

      /// <summary>
      /// Loaded from System32 only, and the returned string is marshalled as Unicode.
      /// </summary>
      [DllImport("winbrand", EntryPoint = "BrandingFormatString", CharSet = CharSet.Unicode, SetLastError = true)]
      [DefaultDllImportSearchPaths(DllImportSearchPath.System32)]
      static extern string BrandingFormatString(string format);

   }
}
