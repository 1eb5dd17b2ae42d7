/*
 * Archive formats: Vf2, GZipDeflate and ZipDeflate, with Unknown as the 0 default.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum VampsetArchiveType
    {
        Unknown,
        Vf2,
        GZipDeflate,
        ZipDeflate
    }
}
