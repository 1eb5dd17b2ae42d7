/*
 * Numbers the device types consecutively from 1 to 15, with None as 0.
 */
namespace Studio.Data.Model
{
  public enum DeviceTypeEnum
  {
    None = 0,
    PX10 = 1,
    PX20 = 2,
    PX30 = 3,
    PX40 = 4,
    LSeries = 5,
    KSeries = 6,
    MSeries = 7,
    Modulex = 8,
    P740 = 9,
    LFZR = 10,
    NonMelrovex = 11,
    S30 = 12,
    P3 = 13,
    P5 = 14,
    Sepam = 15
  }
}
