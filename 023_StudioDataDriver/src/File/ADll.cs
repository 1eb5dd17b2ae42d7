/*
 * Static helpers that read a string from the Windows registry and check that a directory exists.
 * Each problem goes to the debug output and to the event logger, and nothing is thrown to the
 * caller.
 */
using Microsoft.Win32;
using Studio.Logger;
using System;
using System.Diagnostics;
using System.IO;
using System.Security;

namespace Studio.Data.Driver.File;


#nullable disable
public class ADll
{
  public static string GetValueFromRegistry(string keyName, string valueName, string defaultValue)
  {
    string registry;
    try
    {
      // Registry.GetValue returns null when the key is missing and returns the given default when
      // the value name is missing. A value that is not a string fails the cast and lands in the
      // general catch.
      registry = (string) Microsoft.Win32.Registry.GetValue(keyName, valueName, (object) defaultValue);
    }
    catch (SecurityException ex)
    {
      registry = (string) null;
      string message = string.Format("Registry key '{0}' is not accessible due to security problems. ({1})", (object) keyName, (object) ex.Message);
      Debug.WriteLine("Studio::Data::Driver::File::ADll::GetValueFromRegistry(): " + message);
      EventLogger.Instance.WriteError(message);
    }
    catch (Exception ex)
    {
      registry = (string) null;
      string message = string.Format("Registry key '{0}' is not accessible. ({1})", (object) keyName, (object) ex.Message);
      Debug.WriteLine("Studio::Data::Driver::File::ADll::GetValueFromRegistry(): " + message);
      EventLogger.Instance.WriteError(message);
    }
    // After a caught exception the result is null, so the missing-key message is logged as well.
    if (registry == null)
    {
      string message = "Registry key '" + keyName + "' does not exist.";
      Debug.WriteLine("Studio::Data::Driver::File::ADll::GetValueFromRegistry(): " + message);
      EventLogger.Instance.WriteError(message);
    }
    else if (string.Compare(registry, defaultValue) == 0)
    {
      registry = (string) null;
      string message = "Registry key '" + keyName + "' does not contain value name '" + valueName + "'.";
      Debug.WriteLine("Studio::Data::Driver::File::ADll::GetValueFromRegistry(): " + message);
      EventLogger.Instance.WriteError(message);
    }
    return registry;
  }

  /// <summary>
  /// Only logs a warning; the directory is not created and the caller carries on.
  /// </summary>
  public static void CheckDirectory(string path)
  {
    if (Directory.Exists(path))
      return;
    string message = "Directory '" + path + "' does not exist.";
    Debug.WriteLine("Studio::Data::Driver::File::ADll::CheckDirectory(): " + message);
    EventLogger.Instance.WriteWarning(message);
  }
}
