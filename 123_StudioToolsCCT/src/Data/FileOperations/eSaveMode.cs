/*
 * Names four save modes, and eNone, as value zero, is the enum's default value.
 */
namespace Studio.Tools.CCT.Data.FileOperations
{
    public enum eSaveMode { eNone, eAsUserCurve, eAsProductCurve, eAsDccFile }
}
