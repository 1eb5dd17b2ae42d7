#region Using Directives

using System;


#endregion

namespace CommonsLib.Common
{

  /// <summary>
  /// Type of device to manage for transaction.
  /// </summary>
  public enum DeviceType
  {
    /// <summary>
    /// Declaration order fixes the values 0 to 3, so reordering changes any stored or compared
    /// integers.
    /// </summary>
    Px30,
    Px40,
    P5,
    Other
  }

}
