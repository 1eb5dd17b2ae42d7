/*
 * Curve update scopes; eAll is zero, so it is the enum's default value.
 */
namespace Studio.Tools.CCT.Data
{
    public enum eCurveUpdateMode
    {
        eAll = 0,
        eMainCurve,
        eShadowCurve
    }
}
