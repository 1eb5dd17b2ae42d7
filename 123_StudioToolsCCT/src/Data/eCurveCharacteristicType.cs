/*
 * Curve characteristic kinds, numbered implicitly: eOperate is zero, eReset is one, eUnknown is
 * two.
 */
namespace Studio.Tools.CCT.Data
{
    public enum eCurveCharacteristicType
    {
        eOperate = 0,
        eReset,
        eUnknown
    }
}
