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
    Other,
    // The callers' other names for the families above
    Px3 = Px30, P30 = Px30, Px4 = Px40, P40 = Px40, Unknown = Other,
    // Devices the callers tell apart beside them
    DeviceCLT103, DeviceT103, Tortenor, Relay, TCMS, IEDCONFIG, UNDEFINED, Rissx1, Addon, Bayncc, AddonRib
  }

}
