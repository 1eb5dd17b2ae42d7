using Studio.Tools.CCT.Properties;

namespace Studio.Tools.CCT.Communication
{
  /// <summary>
  /// The connection the user prefers, kept in the user settings.
  /// </summary>
  public class ConnectionParametersAsSettings : ConnectionParameters
  {
    public static ConnectionParametersAsSettings Load()
    {
      return new ConnectionParametersAsSettings
      {
        ConnectionType = (ConnectionType)Settings.Default.ConnectionType,
        DeviceAddress = Settings.Default.DeviceAddress,
      };
    }

    public void Save()
    {
      Settings.Default.ConnectionType = (int)ConnectionType;
      Settings.Default.DeviceAddress = DeviceAddress;
      Settings.Default.Save();
    }
  }
}
