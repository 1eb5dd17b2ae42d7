/*
 * Redirects the key path used by the inherited read and write methods to another application key,
 * only when the domain's friendly name equals one fixed executable name.
 */
using System;

namespace CommonsLib.Registry {

  public class AppRegistry : IEDConfiguratorRegistry {
    protected const string REGISTRY_KEY_FPN_EDITOR_NAME = @"Software\Zallanex Electric\fPN Editor";
    protected const string REGISTRY_KEY_FPN_EDITOR_NAME_X64 = @"Software\WOW6432Node\Zallanex Electric\fPN Editor";

    public AppRegistry()
    {
      if (AppDomain.CurrentDomain.FriendlyName == "IEC 61850 fPN Editor.exe")
      { 
        // As in the base class, a 64-bit process gets the WOW6432Node path.
        if(Environment.Is64BitProcess)
        {
          registryKeyName = REGISTRY_KEY_FPN_EDITOR_NAME_X64;
        }
        else {
          registryKeyName = REGISTRY_KEY_FPN_EDITOR_NAME;
        }
      }
    }
  }
}
