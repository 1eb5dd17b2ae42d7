/*
 * Reads and writes typed values under one application registry key, whose path is held in
 * registryKeyName and may be replaced by subclasses. Reads can use the local machine or current
 * user hive, while writes always use the current user hive. Both go through OpenOrCreateSubKey,
 * which opens the local machine key read-only without creating it but creates the current user key
 * if absent. Failures are swallowed: reads return the caller's default and writes do nothing.
 */
namespace CommonsLib.Registry
{
  using System;
  using Microsoft.Win32;

  public class IEDConfiguratorRegistry
  {
    protected const string REGISTRY_KEY_IED_CONFIG_NAME = @"Software\Zallanex Electric\IED Configurator";
    protected const string REGISTRY_KEY_IED_CONFIG_NAME_X64 = @"Software\WOW6432Node\Zallanex Electric\IED Configurator";
    /// <summary>
    /// Set by the field initializer before any subclass constructor body runs, so a subclass can
    /// overwrite it.
    /// </summary>
    protected string registryKeyName = Environment.Is64BitProcess ? REGISTRY_KEY_IED_CONFIG_NAME_X64 : REGISTRY_KEY_IED_CONFIG_NAME;

    public T GetValue<T>(string valueName, T defaultValue, bool user)
    {
      T value = defaultValue;

      RegistryKey appBaseKey = null;

      try
      {
        if (user) appBaseKey = OpenCurrUserSubKey();
        else appBaseKey = OpenLocMachineSubKey();

        if (appBaseKey == null)
        {
          return value;
        }

        // If the stored value has another type, the cast throws, the catch absorbs it, and value
        // stays defaultValue.
        value = (T)appBaseKey.GetValue(valueName, defaultValue);
      }
      catch (Exception) { }
      finally
      {
        if (appBaseKey != null)
        {
          appBaseKey.Close();
          appBaseKey = null;
        }
      }

      return value;

    }

    public void SetValue<T>(string valueName, T value, RegistryValueKind kind)
    {
      RegistryKey appBaseKey = null;

      try
      {
        appBaseKey = OpenCurrUserSubKey();

        if (appBaseKey == null)
        {
          return;
        }

        appBaseKey.SetValue(valueName, value, kind);
        return;
      }
      catch (Exception) { return; }
      finally
      {
        if (appBaseKey != null)
        {
          appBaseKey.Close();
          appBaseKey = null;
        }
      }
    }

    public RegistryKey OpenLocMachineSubKey()
    {
      return OpenLocMachineSubKey(string.Empty);
    }

    public RegistryKey OpenLocMachineSubKey(string subKeyName)
    {
      return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.LocalMachine);
    }

    public RegistryKey OpenCurrUserSubKey()
    {
      return OpenCurrUserSubKey(string.Empty);
    }

    public RegistryKey OpenCurrUserSubKey(string subKeyName)
    {
      return OpenOrCreateSubKey(subKeyName, AppRegistryEnum.CurrentUser);
    }

    private RegistryKey OpenOrCreateSubKey(string subKeyName, AppRegistryEnum registry)
    {
      RegistryKey subKey = null;

      try
      {
        RegistryKey appBaseKey = null;

        if (registry == AppRegistryEnum.LocalMachine)
        {
          appBaseKey = Registry.LocalMachine.OpenSubKey(registryKeyName);

          if (appBaseKey != null)
          {
            subKey = string.IsNullOrEmpty(subKeyName) ? appBaseKey : appBaseKey.OpenSubKey(subKeyName);
          }
        }
        else if (registry == AppRegistryEnum.CurrentUser)
        {
          appBaseKey = Registry.CurrentUser.CreateSubKey(registryKeyName);
          // CreateSubKey opens the key or creates it, so this path yields null only when an
          // exception is caught.
          subKey = string.IsNullOrEmpty(subKeyName) ? appBaseKey : appBaseKey.CreateSubKey(subKeyName);
        }
      }
      catch (Exception) { }

      return subKey;
    }
  }
}
