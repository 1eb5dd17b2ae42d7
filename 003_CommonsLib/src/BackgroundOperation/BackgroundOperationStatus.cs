#region Using Directives


#endregion

namespace CommonsLib.BackgroundOperation {
  /// <summary>
  /// Defines the statuses of this background operation instance.
  /// </summary>
  public enum BackgroundOperationStatus {

    /// <summary>
    /// Indicates the process has ended with success.
    /// </summary>
    Success,

    /// <summary>
    /// Indicates the process has ended with success, with at least one warning.
    /// </summary>
    SuccessWithWarning,

    /// <summary>
    /// Indicates the process has ended with an error.
    /// </summary>
    Error

  }

}
