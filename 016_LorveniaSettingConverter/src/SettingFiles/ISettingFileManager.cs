/*
 * Single entry point over the setting files, which also reports progress and collects errors
 * through its two base interfaces. It offers id-based lookups like ISettingFile, plus GetProduct
 * for an id and GetEmptySetting for an id with a given full display name.
 */
#region ========================================================================= USING =====================================
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public interface ISettingFileManager : IOperationProgress, IErrorCollection
    {
        string GetProduct(IItemId id);

        Setting GetSetting(IItemId id);
        Setting GetEmptySetting(IItemId id, string fullDisplayName);

        IOperand GetSettingOperand(IItemId id);

        Matrix GetMatrix(IItemId id);
    }
}
