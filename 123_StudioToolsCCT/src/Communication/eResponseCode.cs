namespace CommunicationsLib
{
  /// <summary>
  /// The outcome of a curve tool device operation, as the transfer objects and the password entry report it.
  /// </summary>
  public enum eResponseCode
  {
    RESPONSE_OK,
    RESPONSE_BAD,
    RESPONSE_SHOULD_NOT_RESPOND,
    SUCCESS,
    FAIL,
    FAILED,
    CANCEL,
    COMMUNICATION_ERROR,
    NO_DEVICE_CONNECTION,
    NO_PASSWORD_E1,
    PASSWORD_REQUIRED,
    RELAY_BLOCKED,
  }
}
