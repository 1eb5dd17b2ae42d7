/*
 * Lists change kinds numbered implicitly from zero, eAdd, to five, eCurveColorChanged.
 */
namespace Studio.Tools.CCT.Data
{
    public enum eChangeMode
    {
        eAdd = 0,
        eRemove,
        eModify,
        eShowPoints,
        eShowView,
        eCurveColorChanged
    };
}
