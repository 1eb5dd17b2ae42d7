/*
 * Selects the registry hive that OpenOrCreateSubKey reads or creates under.
 */
namespace CommonsLib.Registry {
  internal enum AppRegistryEnum {

    LocalMachine,

    CurrentUser

  }

}
