using Studio.Tools.CCT.Communication;

namespace CCTCommunicationsLib
{
  /// <summary>
  /// Hands out the preferred connection and stores the one the user configured.
  /// </summary>
  public static class ConnectionManager
  {
    public static ConnectionParametersAsSettings GetPreferedConnectionParams()
    {
      return ConnectionParametersAsSettings.Load();
    }

    public static ConnectionParametersAsSettings GetConnectionParameters(ConnectionType connectionType)
    {
      ConnectionParametersAsSettings parameters = ConnectionParametersAsSettings.Load();
      parameters.ConnectionType = connectionType;
      return parameters;
    }

    public static void StoreConnection(ConnectionParametersAsSettings parameters)
    {
      parameters.Save();
    }
  }
}
