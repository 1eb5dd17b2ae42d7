/*
 * Numbers curve subdomains starting at one, so CURVE_1 is 1 and CURVE_4 is 4.
 */
namespace Studio.Tools.CCT.Communication
{
    public enum eSubdomains
    {
        CURVE_1 = 1,
        CURVE_2,
        CURVE_3,
        CURVE_4
    };
}
